' Serializable 2D search options, whose values count up from 0 in declaration order.
Namespace SOLROTOR
<Serializable> Public Enum SearchMethod
    CuckooNonCirc
    SlopeSearch
    PathSearch
    GrecoMethod
    EntryExit
End Enum
End Namespace
