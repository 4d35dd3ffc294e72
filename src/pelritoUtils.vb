' The project's file, text and program helpers that NmeaGPS imports.
Namespace Global
    Public Module pelritoUtils

        Public Function GetTempFolder() As String
            ' The trailing separator is trimmed so callers can add their own without doubling it;
            ' "/tmp/" becomes "/tmp", and Path.Combine(GetTempFolder(), "nmea.txt") gives
            ' "/tmp/nmea.txt".
            Return Path.GetTempPath().TrimEnd(Path.DirectorySeparatorChar)
        End Function

        Public Function GetMyDaldarixFolder() As String
            Dim sFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Daldarix")
            ' CreateDirectory does nothing when the folder already exists, so every caller gets an
            ' existing folder without checking first.
            Directory.CreateDirectory(sFolder)
            Return sFolder
        End Function

        Public Function GetConfigSetting(ByVal sKey As String) As String
            ' The control's configuration lines, such as LASERPORT or MISCPORT, are read from this
            ' file in the Daldarix folder.
            Return ReadKeyValue("K-config.txt", sKey)
        End Function

        ''' <summary>
        ''' Job header keys, such as EXASCIIFORM, come from their own file in the same folder and
        ''' use the same matching rules.
        ''' </summary>
        Public Function GetCurrentJobHeaderEntry(ByVal sKey As String) As String
            Return ReadKeyValue("K-jobheader.txt", sKey)
        End Function

        ''' <summary>
        ''' The value of a KEY=value line of a file in the Daldarix folder, "" when the file or the key is missing.
        ''' </summary>
        Private Function ReadKeyValue(ByVal sFileName As String, ByVal sKey As String) As String
            Dim sFile As String = Path.Combine(GetMyDaldarixFolder(), sFileName)
            ' A missing file gives "", the same result as a missing key.
            If File.Exists(sFile) = False Then Return ""
            For Each sLine As String In File.ReadAllLines(sFile)
                ' Keys match without regard to case, but the value keeps its case. The first
                ' matching line wins. Example: key "port" returns "/tmp/x" for "PORT=/tmp/x", but
                ' does not match "LASERPORT=/tmp/y".
                If sLine.ToUpper().StartsWith(sKey.ToUpper() & "=") Then Return sLine.Substring(sKey.Length + 1)
            Next
            Return ""
        End Function

        Public Function getAppPath() As String
            ' The base directory is trimmed like the temp folder, so paths built from it need a
            ' leading separator.
            Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
        End Function

        Public Function GetMyMobileResourcesFile(ByVal sName As String) As String
            ' The parts are joined with backslashes rather than Path.Combine.
            Return getAppPath() & "\Resources\" & sName
        End Function

        Public Function isPC() As Boolean
            ' Only Windows CE counts as not a PC.
            Return Environment.OSVersion.Platform <> PlatformID.WinCE
        End Function

        Public Function isELTARELMobile() As Boolean
            Dim oEntry As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
            ' GetEntryAssembly can return Nothing under some hosts, and that case counts as false.
            Return oEntry IsNot Nothing AndAlso oEntry.GetName().Name.StartsWith("ELTAREL")
        End Function

        Public Function GetHeroColor() As Color
            Return Color.FromArgb(240, 80, 0)
        End Function

        Public Function StandardDate(ByVal d As Date, ByVal bWithTime As Boolean) As String
            ' The parts run from largest to smallest, so these strings sort in time order. The
            ' hour is 24-hour.
            If bWithTime Then Return d.ToString("yyyy-MM-dd HH:mm:ss")
            Return d.ToString("yyyy-MM-dd")
        End Function

        Public Function ToInt(ByVal s As String) As Integer
            Dim i As Integer
            ' TryParse leaves i at 0 on failure, so "abc", "" and Nothing all give 0. The
            ' invariant culture fixes the number format whatever the machine's culture is.
            Integer.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, i)
            Return i
        End Function

        Public Function ToDouble(ByVal s As String) As Double
            Dim d As Double
            ' Example: "12.34" gives 12.34 on any machine culture, and text that fails to parse
            ' gives 0.
            Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d)
            Return d
        End Function

        Public Function ToDate(ByVal s As String) As Date
            Dim d As Date
            ' Date.MinValue marks text that could not be read as a date.
            If Date.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            Return Date.MinValue
        End Function

        Public Function getCSVField(ByVal i As Integer, ByVal s As String, ByVal sSep As String) As String
            Dim sFields() As String = s.Split(sSep)
            ' Index 0 is the first field. An index past the end gives "", and so does
            ' getCSVFieldN, which then returns 0.
            If i < sFields.Length Then Return sFields(i)
            Return ""
        End Function

        Public Function getCSVFieldN(ByVal i As Integer, ByVal s As String, ByVal sSep As String) As Double
            Return ToDouble(getCSVField(i, s, sSep))
        End Function

        Public Sub AppendToFile(ByVal sFile As String, ByVal s As String)
            ' A line break is added after each call, and AppendAllText creates the file if it is
            ' missing.
            File.AppendAllText(sFile, s & Environment.NewLine)
        End Sub

        Public Sub WriteCompleteFile(ByVal sFile As String, ByVal s As String)
            ' The folder is created first so that writing into a new folder does not fail.
            Directory.CreateDirectory(Path.GetDirectoryName(sFile.Replace("\", "/")))
            File.WriteAllText(sFile, s)
        End Sub

        Public Function ReadCompleteFile(ByVal sFile As String) As String
            Return File.ReadAllText(sFile)
        End Function

        Public Sub DeleteFile(ByVal sFile As String)
            ' A file that is already absent is not an error.
            If File.Exists(sFile) Then File.Delete(sFile)
        End Sub

        Public Function GetFileLength(ByVal sFile As String) As Long
            ' FileInfo.Length throws when the file does not exist.
            Return New FileInfo(sFile).Length
        End Function

        ''' <summary>
        ''' A program that can't be started is reported in a message, not thrown.
        ''' </summary>
        Public Sub StartNewApp(ByVal sApp As String, ByVal sArgs As String, ByVal bShow As Boolean, ByVal bWait As Boolean, ByVal bMinimised As Boolean)
            Try
                ' Backslashes become forward slashes, so paths built with "\", such as the one in
                ' ShowPrecisionApp, still resolve where "/" is the separator.
                Dim oInfo As New ProcessStartInfo(sApp.Replace("\", "/"), sArgs)
                If bShow = False Then oInfo.WindowStyle = ProcessWindowStyle.Hidden
                ' This check comes after the hidden one, so when both flags are set the window
                ' starts minimised.
                If bMinimised Then oInfo.WindowStyle = ProcessWindowStyle.Minimized
                Dim oApp As Process = Process.Start(oInfo)
                ' With bWait the caller blocks until the program exits; otherwise it returns as
                ' soon as the program starts.
                If bWait Then oApp.WaitForExit()
            Catch ex As Exception
                MessageBox.Show("Unable to start " & sApp & Environment.NewLine & ex.Message)
            End Try
        End Sub

        Public Sub pauseForSecs(ByVal iSecs As Integer)
            Dim dtEnd As Date = Date.Now.AddSeconds(iSecs)
            ' DoEvents keeps messages and Forms timers running during the wait, and the short
            ' sleep avoids a busy loop. A count of zero or less returns at once.
            Do While Date.Now < dtEnd
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
        End Sub

    End Module

    Public Module pelritoUtilsMobile

        Public Function GetDeviceModel() As String
            ' The machine name is what is reported as the device model.
            Return Environment.MachineName
        End Function

        Public Sub ShowLocationAPIApp()
            ' Both launchers start the program shown and do not wait for it; a failure to start
            ' appears as a message box from StartNewApp.
            StartNewApp(getAppPath() & "\LocationAPI\win10LocationAPI.exe", "", True, False, False)
        End Sub

        Public Sub ShowPrecisionApp()
            StartNewApp(getAppPath() & "\TPSDK\pelritoTPSDK.exe", "", True, False, False)
        End Sub

    End Module
End Namespace
