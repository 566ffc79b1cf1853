' Lists the three kinds of directory object a search can target.
Option Strict On
Public Enum ADSearchType
    Computers
    Groups
    Users
End Enum
