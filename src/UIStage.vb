''' <summary>
''' Lists the five user-interface stages, Starting through Terminating, numbered 0 to 4.
''' </summary>
Friend Enum UIStage
    Starting
    Licensing
    Updating
    Launching
    Terminating
End Enum
