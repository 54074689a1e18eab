''' <summary>
''' Holds program-wide constants and shared mutable state: fixed paths under c:\sonda, ping and
''' percentage limits, server strings, a reboot counter and an INIFiles object built from QOE.ini
''' when the module first initializes.
''' </summary>
Module VARS

    Public Const SystemDir As String = "c:\sonda\"
    Public Const Url As String = "www.yahoo.es"
    Public Const MaxPing As Integer = 6
    Public Const MaxPercentage As Integer = 100
    Public Const MinPercentage As Integer = 30
    Public Const PathArchive As String = "c:\sonda\KeepAlive\BackupData.log"
    Public Const PathLog As String = "c:\sonda\LogKeepAlive.txt"

    Public OK As Boolean = True
    Public ServerSEC As String = "http://qos.example"
    Public SERVER1 As String = ""
    Public SERVER2 As String = ""
    Public reboot As Integer = 0
    Public ArchiveXML As String = "Availability.xml"
    Public LogKeepAlive As String = "c:\sonda\Log."
    Public QOE As New INIFiles("c:\sonda\QOE.ini")

End Module
