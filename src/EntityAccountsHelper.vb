Option Compare Text

Imports RKbaseCommon

''' <summary>
''' The accounts of entities for one run (month-end costing, cost reports): the same look-ups as
''' CommonDAL.GetEntityAccKey and TelrariaCommon.GetEntityMaterialKey, each asked of the database
''' once per helper. Kinds: Materials, Production, Stock, ExpMatl, ExpMain, ExpSalary, ExpCoop,
''' ExpCoopDirect, ExpDistrib, ExpSales, ExpAdmin, Income. An account setting may name several
''' accounts separated by commas (or semicolons); GetEntityAccKeys gives them one by one.
''' </summary>
Public Class EntityAccountsHelper

    Private ReadOnly mAccKeys As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mMaterialKeys As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mAccKeyLists As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        MyBase.New()
    End Sub

    Private Shared Function CacheKey(ByVal ParamArray parts() As Object) As String
        Return String.Join(ChrW(1), parts.Select(Function(p) CommonRes.GetStr(p)))
    End Function

    ''' <summary>The entity's account of the kind (Nothing when none is set).</summary>
    Public Function GetEntityAccKey(ByVal entityType As String, ByVal entityID As String, ByVal accType As String) As String
        Dim key As String = CacheKey(entityType, entityID, accType)
        Dim res As String = Nothing
        If Not mAccKeys.TryGetValue(key, res) Then
            res = CommonDAL.GetEntityAccKey(entityType, entityID, accType)
            mAccKeys.Add(key, res)
        End If
        Return res
    End Function

    ''' <summary>
    ''' The entity's stock account: its Materials account, else its Production or Stock account with
    ''' the warehouse number (see TelrariaCommon.GetEntityMaterialKey).
    ''' </summary>
    Public Function GetEntityMaterialKey(ByVal entityType As String, ByVal entityID As String, Optional ByVal wrhNum As Integer = 1) As String
        Dim key As String = CacheKey(entityType, entityID, wrhNum)
        Dim res As String = Nothing
        If Not mMaterialKeys.TryGetValue(key, res) Then
            res = TelrariaCommon.GetEntityMaterialKey(entityType, entityID, wrhNum)
            mMaterialKeys.Add(key, res)
        End If
        Return res
    End Function

    ''' <summary>Every account of the kind set for the entity, in the order given; an empty list when none.</summary>
    Public Function GetEntityAccKeys(ByVal entityType As String, ByVal entityID As String, ByVal accType As String) As List(Of String)
        Dim key As String = CacheKey(entityType, entityID, accType)
        Dim res As List(Of String) = Nothing
        If Not mAccKeyLists.TryGetValue(key, res) Then
            res = SplitKeys(GetEntityAccKey(entityType, entityID, accType))
            mAccKeyLists.Add(key, res)
        End If
        Return New List(Of String)(res)
    End Function

    ''' <summary>Every account of the kind set for the entity, asked of the database on each call.</summary>
    Public Shared Function GetEntityAccKeys2(ByVal entityType As String, ByVal entityID As String, ByVal accType As String) As List(Of String)
        Return SplitKeys(CommonDAL.GetEntityAccKey(entityType, entityID, accType))
    End Function

    Private Shared Function SplitKeys(ByVal value As String) As List(Of String)
        Dim res As New List(Of String)
        For Each part As String In CommonRes.GetStr(value).Split(New Char() {","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim k As String = part.Trim()
            If k <> String.Empty AndAlso Not res.Contains(k, StringComparer.OrdinalIgnoreCase) Then res.Add(k)
        Next
        Return res
    End Function

End Class
