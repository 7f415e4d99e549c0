Namespace MyTools
''' <summary>
''' Permission flags that MyPermission combines; All holds all four.
''' </summary>
<Flags()> _
Public Enum Permissions
    Create = 1
    Read = 2
    Update = 4
    Delete = 8
    All = Create Or Read Or Update Or Delete
End Enum
End Namespace
