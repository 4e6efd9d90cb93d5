''' <summary>
''' Integer-backed browser tab kinds: Standard is 0, and the four ActView kinds are 1 through 4.
''' </summary>
Public Enum BrowserTabType As Integer
    Standard = 0
    ActViewContact = 1
    ActViewCompany = 2
    ActViewGroup = 3
    ActViewOpportunity = 4
End Enum
