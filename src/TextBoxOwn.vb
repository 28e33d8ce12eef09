Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

Public Class TextBoxOwn

    Inherits System.Windows.Forms.TextBox

    ''' <summary>
    ''' Only this message, the Win32 paint message, triggers the custom border.
    ''' </summary>
    Private Const WM_PAINT As Integer = 15

    ' definiert neue Farbeigenschaft für Rand
    Private myBorderCol As Color

    ' imports nötig damit Canvas zur
    ' manipulation des Randes geholt werden kann
    Private Declare Function ReleaseDC Lib "user32" _
     (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Int32

    Private Declare Function GetWindowDC Lib "user32" _
     (ByVal hwnd As IntPtr) As IntPtr

    ' neue Eigenschaft Bordercolor
    Public Property BorderColor() As Color
        Get

            Return myBorderCol
        End Get
        Set(ByVal value As Color)
            myBorderCol = value
            ' Refresh repaints at once, so a new colour shows without waiting for the next paint.
            Me.Refresh()
        End Set
    End Property

    Public Sub New()
        myBorderCol = Color.Black
        ' setzt Rahmen mit Einsabekontur
        Me.BorderStyle = BorderStyle.FixedSingle
    End Sub


    ' WndProc muss überschrieben werden, um den Rahmen
    ' zu malen
    '
    ' Sobald WM_PAINT empfangen wird, wird der Rand gezeichnet
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' alles durch die Mutterklasse ausführen
        MyBase.WndProc(m)

        ' The base class paints first, so the border drawn afterwards stays on top of the system's
        ' own painting.
        Try
            ' Erst mal gucken ob mann Rand hat
            If Me.BorderStyle <> Windows.Forms.BorderStyle.FixedSingle Then
                Exit Sub
            End If
            If m.Msg = WM_PAINT Then
                ' okay, jetzt wissen wir, dass wir malen können
                ' und wo wir malen sollen, rufen wir uns mal
                ' selber auf :)
                DrawBorder()
            End If

        Catch ex As Exception
            ' Errors only go to debug output, so a drawing failure never leaves the message
            ' handling.
            Debug.WriteLine("Fehler in WndProc " & ex.Message)
            Debug.WriteLine("StackTrace " & ex.StackTrace)
        End Try
    End Sub

    ' zu überschreibende drawBorder Methode um Rand zu verändern
    '
    ' External: malt die neuen Rand
    Protected Overridable Sub DrawBorder()
        On Error Resume Next

        ' Canvas des ganzen Fensters holen, samt Rand des Systems
        Dim hdc As IntPtr = GetWindowDC(Me.Handle)

        ' Graphik Objekt erzeugen
        Dim gra As Graphics = Graphics.FromHdc(hdc)

        ' neues Rechteck von akutelem Abschnitt erstellen
        Dim selektionRect As Rectangle = New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)

        ' neuer Stift für Rand erstellen
        Dim pen As Pen = New Pen(myBorderCol, 1)

        'malt den Rand mit dem neuen Stift
        gra.DrawRectangle(pen, selektionRect)


        '----  Erst noch Sachen abräumen bzw. Ressourcen freigeben!

        pen.Dispose()
        ' Graphics is disposed before the device context is released, because it still draws
        ' through that handle.
        gra.Dispose()

        ' canvas wieder freigeben
        ReleaseDC(Me.Handle, hdc)

    End Sub


End Class
