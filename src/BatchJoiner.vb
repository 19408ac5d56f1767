' Merges several downloaded batch files of one site into a single batch and lets the user save it.
' The constructor logs the start. Each Add call parses one batch's header and command section into
' shared state and appends the batch's body. Finish writes the merged header, commands and bodies
' to a temp file, which is then copied to where the user chooses. All Add calls must come before
' Finish, which neither clears nor resets the collected state.
Option Explicit On

Imports System.IO
Imports System.Data.SqlClient
Imports System
Imports System.Collections.Generic

Public Class BatchJoiner
    Dim _parent As MainForm
    Dim _path As String
    ''' <summary>
    ''' Eight header lines kept in output order: DatabaseName, SiteID, BatchNumber, FirstRow,
    ''' RowsCount, CheckSumVersion, CheckSumValue and the separator. An empty slot means no batch
    ''' has filled it yet.
    ''' </summary>
    Dim _headerRows = {"", "", "", "", "", "", "", ""}
    ''' <summary>
    ''' Maps each command name to its distinct values in first-seen order, merged over all batches.
    ''' </summary>
    Dim _commands As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Body text of each batch, in the order the batches were added.
    ''' </summary>
    Dim _data As New List(Of String)
    ''' <summary>
    ''' Running total of RowsCount across all added batches.
    ''' </summary>
    Dim _rowsCount As Integer = 0

    Public Sub New(ByVal Parent As MainForm, ByVal Name As String)
        _parent = Parent
        Progress("Sloučení dávek střediska " + Name, ILogWriter.LineStyle.Message)
    End Sub

    Public Sub Add(ByVal Path As String, ByVal Folder As String, ByVal File As String, ByVal Number As String)
        ' A batch must open with the eight header lines in exactly this order (an optional LastRow
        ' after FirstRow aside). A missing or misplaced line throws before this batch adds anything
        ' to _data.
        Dim reader As StreamReader = Tools.DownloadReader(Path, Folder, File + ".zip", 1250, 0, "")
        Dim line As String

        Progress("Dávka č. " + Number, ILogWriter.LineStyle.Description)

        line = reader.ReadLine
        If line.StartsWith("DatabaseName: ") Then
            _headerRows(0) = line
        Else
            Throw New Exception("neplatný formát souboru, chybí DatabaseName")
        End If

        line = reader.ReadLine
        If line.StartsWith("SiteID: ") Then
            _headerRows(1) = line
        Else
            Throw New Exception("neplatný formát souboru, chybí SiteID")
        End If

        line = reader.ReadLine
        If line.StartsWith("BatchNumber: ") Then
            ' BatchNumber and FirstRow are kept from the first batch only. The other header slots
            ' are overwritten, so the last batch's value wins.
            If _headerRows(2) = "" Then
                _headerRows(2) = line
            End If
        Else
            Throw New Exception("neplatný formát souboru, chybí BatchNumber")
        End If

        line = reader.ReadLine
        If line.StartsWith("FirstRow: ") Then
            If _headerRows(3) = "" Then
                _headerRows(3) = line
            End If
        Else
            Throw New Exception("neplatný formát souboru, chybí FirstRow")
        End If

        line = reader.ReadLine
        ' A LastRow line (CreateDataBatch writes one) is skipped, as Replicator does.
        If line.StartsWith("LastRow: ") Then line = reader.ReadLine
        If line.StartsWith("RowsCount:") Then
            ' Totals are summed, e.g. batches with "RowsCount: 120" and "RowsCount: 80" give
            ' "RowsCount: 200".
            _rowsCount += CInt(line.Split(":"c)(1))
            _headerRows(4) = "RowsCount: " + CStr(_rowsCount)
        Else
            Throw New Exception("neplatný formát souboru, chybí RowsCount")
        End If

        line = reader.ReadLine
        If line.StartsWith("CheckSumVersion: ") Then
            _headerRows(5) = line
        Else
            Throw New Exception("neplatný formát souboru, chybí CheckSumVersion")
        End If

        line = reader.ReadLine
        If line.StartsWith("CheckSumValue: ") Then
            _headerRows(6) = line
        Else
            Throw New Exception("neplatný formát souboru, chybí CheckSumValue")
        End If

        line = reader.ReadLine
        If line.StartsWith("=====") Then
            _headerRows(7) = line
        Else
            Throw New Exception("neplatný formát souboru, chybí Oddělovač hlavičky")
        End If

        Dim nameValue As String()

        line = reader.ReadLine()
        ' Command lines run until the next line beginning with "===", and each is read as "Name:
        ' v1,v2". A value already stored under that name is not added again.
        While Not line.StartsWith("===")
            If line.Contains(":") Then
                Dim pom = line.Split(":"c)

                If Not _commands.ContainsKey(pom(0)) Then _commands.Add(pom(0), New List(Of String))

                nameValue = Trim(pom(1)).Split(","c)

                For Each par As String In nameValue
                    If Not _commands(pom(0)).Contains(par) Then _commands(pom(0)).Add(par)
                Next

            Else
                Throw New Exception("neplatný formát souboru, v části command chybí znak :")
            End If

            line = reader.ReadLine()
        End While

        ' Everything after the command section's closing separator is the body, stored whole.
        _data.Add(reader.ReadToEnd())

        reader.Close()
        reader.Dispose()
    End Sub


    Public Sub Finish()
        Dim fileName As String = System.IO.Path.GetTempFileName()
        Dim writer As New StreamWriter(fileName)
        Dim i As Integer

        For i = 0 To 7
            writer.WriteLine(_headerRows(i))
        Next


        Dim line As String = ""

        ' Each command is written as "Name: v1,v2", with names in the order they were first seen.
        For Each item As String In _commands.Keys
            line = item + ": "
            Dim isFirst As Boolean = True
            For Each parameter As String In _commands(item)
                If isFirst Then
                    isFirst = False
                    line += parameter
                Else
                    line += "," & parameter
                End If
            Next
            writer.WriteLine(line)
        Next

        writer.WriteLine("================================================================================")
        ' Bodies are written back to back, with nothing inserted between them.
        For Each str As String In _data
            writer.Write(str)
        Next
        writer.Flush()
        writer.Close()

        Dim dlg As New SaveFileDialog

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            File.Copy(fileName, dlg.FileName, True)
            Progress("Uloženo do " + dlg.FileName, ILogWriter.LineStyle.Message)
        Else
            Progress("přerušeno", ILogWriter.LineStyle.Err)
        End If
        ' The temp file is deleted whether the user saved or cancelled.
        File.Delete(fileName)

        dlg = Nothing
    End Sub

    Public Sub Progress(ByVal Text As String, ByVal Style As ILogWriter.LineStyle, Optional ByVal Position As Integer = -1)
        ' Position is not used; every message goes to the parent's log.
        _parent.Log.WriteLine(Text, Style, -1, False, False)
    End Sub

End Class
