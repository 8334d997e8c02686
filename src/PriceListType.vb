Option Compare Text

''' <summary>
''' The kinds of price list, stored in PriceListHeader.Type as one letter: S a sale list, P a
''' purchase list (supplier prices), C a cost list. Each value is the code of its letter, so
''' ChrW(type) gives the stored letter and AscW(letter) the type.
''' </summary>
Public Enum PriceListType
    ''' <summary>'S': sale prices.</summary>
    Sale = 83
    ''' <summary>'P': purchase prices.</summary>
    Purchase = 80
    ''' <summary>'C': cost prices.</summary>
    Cost = 67
End Enum
