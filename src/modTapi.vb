''' <summary>
''' The objects that the whole program shares. frmStart.Start_Load creates them in this order:
''' cEinst (which creates cIniFile), the three databases, then cTapi.
''' </summary>
Module modTapi
    Public cEinst As Einst
    Public cIniFile As IniFile
    Public cTapi As Tapi
    Public dbHWINI As DB
    Public dbAdressen As DB
    Public dbDaten As DB
End Module
