Imports CustCommon.BankingSchemas
Imports RkBaseCommon.Entities
Imports RKbaseCommon.Enums

Namespace BankingSchemas

End Namespace
