' Sets the current thread's UI culture from a language value, and writes byte arrays held in the
' project resources to files beside the running assembly. ExtractResource writes two library files
' when they are absent. For Ru or Ua it also writes a satellite resource file into a "ru" or "uk"
' subfolder, dated with the assembly's last write time. Errors while writing are swallowed.
Imports System.Globalization
Imports System.Threading
Imports System.IO
Imports System.Reflection

Public Class LngTools
    Public Enum Languages
        Cz = 0
        En = 1
        Ru = 2
        Ua = 3
    End Enum

    ''' <summary>
    ''' Matching ignores case, so "ru" and "RU" both give Ru; null, empty or unparsable text gives
    ''' defaultValue.
    ''' </summary>
    Public Shared Function Parse(ByVal value As String, ByVal defaultValue As Languages) As Languages
        If String.IsNullOrEmpty(value) Then Return defaultValue
        Try
            Return CInt([Enum].Parse(GetType(Languages), value, True))
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Only CurrentUICulture changes, so number and date formatting keep the thread's
    ''' CurrentCulture.
    ''' </summary>
    Public Shared Sub ApplyCulture(ByVal lng As Languages)
        Select Case lng
            Case Languages.Cz
                Thread.CurrentThread.CurrentUICulture = New CultureInfo("cs-CZ")

            Case Languages.En
                Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")

            Case Languages.Ru
                Thread.CurrentThread.CurrentUICulture = New CultureInfo("ru-RU")

            Case Languages.Ua
                Thread.CurrentThread.CurrentUICulture = New CultureInfo("uk-UA")

        End Select
    End Sub

    Public Shared Sub ExtractResource(ByVal lng As Languages)
        Dim applicationDate As Date = File.GetLastWriteTime(Reflection.Assembly.GetExecutingAssembly.Location)

        ' These calls pass no date, so IsOlder returns False and each file is written only when it
        ' does not exist yet.
        TryCreateFileFromRessource("", "ICSharpCode.SharpZipLib.dll", My.Resources.Resource.SharpZipLib)
        TryCreateFileFromRessource("", "Microsoft.Web.Services3.dll", My.Resources.Resource.WSE30)
        If lng = Languages.Ru Then
            TryCreateFileFromRessource("ru", "BridaTia.resources.dll", My.Resources.Resource.ru, applicationDate)
        End If
        If lng = Languages.Ua Then
            TryCreateFileFromRessource("uk", "BridaTia.resources.dll", My.Resources.Resource.uk, applicationDate)
        End If
    End Sub

    Private Shared Function TryCreateFileFromRessource(ByVal subfolder As String, ByVal fileName As String, _
        ByVal Buffer() As Byte, Optional ByVal assembyDate As Date? = Nothing) As Boolean
        Try
            ' With an empty subfolder this is just the assembly's own folder.
            Dim Path As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location) + If(subfolder <> "", "\", "") + subfolder
            If Not Directory.Exists(subfolder) Then IO.Directory.CreateDirectory(Path)

            ' For subfolder "ru" this gives the assembly folder plus "\ru\" plus the file name; an
            ' empty subfolder gives the folder plus "\" plus the file name.
            fileName = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location) + "\" + subfolder + If(subfolder <> "", "\", "") + fileName
            If Not File.Exists(fileName) OrElse IsOlder(fileName, assembyDate) Then CreateFile(fileName, Buffer, assembyDate)

        Catch
        End Try
    End Function

    Private Shared Function IsOlder(ByVal fileName As String, Optional ByVal assembyDate As Date? = Nothing) As Boolean
        If assembyDate IsNot Nothing Then
            ' Both dates go through Tools.FixDate with DateAccuracy.Day, and only a strictly
            ' earlier file date counts as older.
            Return (Tools.FixDate(File.GetLastWriteTime(fileName), Tools.DateAccuracy.Day) < Tools.FixDate(assembyDate.Value, Tools.DateAccuracy.Day))
        End If
        Return False
    End Function

    Private Shared Sub CreateFile(ByVal fileName As String, ByVal Buffer() As Byte, Optional ByVal assembyDate As Date? = Nothing)
        Using fs As FileStream = File.Create(fileName)
            fs.Write(Buffer, 0, Buffer.GetLength(0))
            fs.Close()
        End Using
        ' Copying the assembly date here makes the next IsOlder check compare equal, so the file
        ' is not rewritten on every run.
        If (assembyDate IsNot Nothing) Then File.SetLastWriteTime(fileName, assembyDate.Value)
    End Sub

End Class
