' 3D search options; their numbers differ from SearchMethod's, for example EntryExit is 2 here but
' 4 there.
Namespace SOLROTOR
<Serializable> Public Enum SearchMethod3d
    SlopeSearch
    Cuckoo
    EntryExit
End Enum
End Namespace
