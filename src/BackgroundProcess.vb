' Base for long-running jobs that report progress either through a BackgroundWorker or straight to
' a log writer. Until Start stores a worker, CancellationPending reads False and Progress writes
' only to pLog, if a derived class has set it. An override of Start must call this base version,
' or progress never reaches the worker.
Imports System.ComponentModel

Public MustInherit Class BackgroundProcess

    Private pBW As BackgroundWorker
    Protected pLog As ILogWriter

    Public Overridable Sub Start(ByRef BW As BackgroundWorker)
        pBW = BW
    End Sub

    Public ReadOnly Property CancellationPending() As Boolean
        Get
            If pBW Is Nothing Then Return False Else Return pBW.CancellationPending
        End Get
    End Property

    Public Class ProgressInfo
        Public Text As String = ""
        Public Style As ILogWriter.LineStyle = ILogWriter.LineStyle.Description
        Public Position As Integer = -1
    End Class

    Public Sub Progress(ByVal Text As String, ByVal Style As ILogWriter.LineStyle, Optional ByVal Position As Integer = -1)

        If pBW Is Nothing Then
            If Not pLog Is Nothing Then
                ' Without a worker the given Style and Position are dropped, and every line is
                ' written with the Description style.
                pLog.WriteLine(Text, ILogWriter.LineStyle.Description, -1, False, False)
            End If
        Else
            Dim PI As New ProgressInfo
            PI.Text = Text
            PI.Style = Style
            PI.Position = Position
            ' The percentage is always 0, so the handler must read the ProgressInfo from UserState
            ' to get the text, style and position.
            pBW.ReportProgress(0, PI)
        End If

    End Sub


End Class
