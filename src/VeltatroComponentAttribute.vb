''' <summary>
''' Attribute for properties and fields that carries an index, description, type, length, start
''' position and optional comment and number. The constructor fixes all of them, and they stay
''' publicly settable.
''' </summary>
<AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field)>
Public Class VeltatroComponentAttribute
    Inherits Attribute

    Public Property Index As Integer
    Public Property Description As String
    Public Property [Type] As System.Type
    Public Property Length As Integer
    Public Property StartPosition As Integer
    Public Property Comment As String
    Public Property BriteTecNo As String

    ''' <summary>
    ''' The two optional arguments default to Nothing, so Comment and BriteTecNo stay Nothing unless
    ''' passed.
    ''' </summary>
    Public Sub New(index As Integer, description As String, type As System.Type, length As Integer, startPosition As Integer, Optional comment As String = Nothing, Optional britetecNo As String = Nothing)
        Me.Index = index
        Me.Description = description
        Me.Type = type
        Me.Length = length
        Me.StartPosition = startPosition
        Me.Comment = comment
        Me.BriteTecNo = britetecNo
    End Sub
End Class
