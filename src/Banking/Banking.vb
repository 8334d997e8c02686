Imports CustCommon.Banking
Imports RkBaseCommon.Entities
Imports RKbaseCommon.Enums

Namespace Banking

End Namespace
