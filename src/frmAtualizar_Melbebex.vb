Imports System.Diagnostics
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports System.Threading.Tasks

Public Class frmAtualizar_Melbebex
    ''' <summary>
    ''' Kills every process with this name and waits for each to exit; returns True if any was
    ''' found, False if none runs or a kill throws.
    ''' </summary>
    Private Function MatarProcesso(ByVal nomeProcesso As String) As Boolean
        Try
            Dim processos As Process() = Process.GetProcessesByName(nomeProcesso)

            If processos.Any() Then
                For Each proc As Process In processos
                    proc.Kill()
                    proc.WaitForExit()
                Next
                Return True
            End If
        Catch erro As Exception
            Return False
        End Try
    End Function

    Private Sub ExecutarProcesso(ByVal nomeProcesso As String)
        Process.Start(nomeProcesso)
    End Sub

    ''' <summary>
    ''' Width - 1 and Height - 1 keep the right and bottom edges visible, since DrawRectangle spans
    ''' one pixel more than its size.
    ''' </summary>
    Private Sub frmAtualizar_Melbebex_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Dim Ret As New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
        Using pCor As New Pen(Color.FromArgb(11, 130, 220), 1)
            pCor.Alignment = PenAlignment.Center
            e.Graphics.DrawRectangle(pCor, Ret)
        End Using
    End Sub

    Private Async Sub frmAtualizar_Melbebex_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            Dim tarefa As New Atualizacao()

            ' Results are ignored, so the update goes ahead even if neither process was running.
            MatarProcesso("Automatiza.Monitor")
            MatarProcesso("MelbeBex.UI.WF")

            lblTitulo.Text = "Atualizando..."

            ' The update runs on a thread-pool thread so the form stays responsive; the label is
            ' cleared back on the UI thread.
            Await Task.Run(Sub() tarefa.Atualizar())

            lblTitulo.Text = ""

        Catch ex As Exception
            MsgBox($"Erro ao realizar a atualização do Retaguarda. {vbNewLine} Detalhe:{vbNewLine}{ex.Message}", MsgBoxStyle.Critical, "Atualização")
        Finally
            ' Runs after success or error alike, then End closes the whole application.
            Me.Dispose()
            End
        End Try
    End Sub
End Class
