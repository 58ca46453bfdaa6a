''' <summary>
''' Run mode chosen for the screen saver; CONFIG is the zero default.
''' </summary>
Public Enum SS_MODE
    CONFIG = 0
    SCREEN_SAVER
    PREVIEW
    TEST
End Enum
