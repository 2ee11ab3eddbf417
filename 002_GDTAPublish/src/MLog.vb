Imports GBasicCS

''' <summary>
''' The part's trace: each line goes, with its time and level, to GLocalPath\Log\DTA\GDTAPublish.log.
''' </summary>
Module MLog

    Friend Sub Log(ByVal level As TraceLevel, ByVal text As String)
        Dim logFile As New GBasic.GLogFile()
        logFile.Init(GBasicGBGlobal_definst.GB.GLocalPath + "\Log\DTA\GDTAPublish.log")
        logFile.Log(String.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2}", Date.Now, level, text))
    End Sub

End Module
