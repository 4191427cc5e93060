' Plain stand-in for the maker's costing library CostingClass.pRoMiSeCosting.CostClass, which is
' not to be had here. ClsSql only creates one and calls no member, so it stays empty.
Namespace CostingClass.pRoMiSeCosting
    Public Class CostClass
    End Class
End Namespace
