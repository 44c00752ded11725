''' <summary>
''' Which language folder Pathes.Localize gives: SHARED is the one the device runs, shared by every
''' application (Localize's negative language).
''' </summary>
Public Enum RUN
    [SHARED] = -1
End Enum
