' A TabControl whose tab headers can be hidden. PN_MostraAbas shrinks the header items, and
' WndProc grows the rectangle that TCM_ADJUSTRECT returns so pages cover the freed area.
Imports System.Runtime.InteropServices.Marshal

Partial Public Class PN_Tab
    Inherits TabControl
    ' esconder as abas
    Private Const TCM_ADJUSTRECT As Integer = &H1328
    ''' <summary>
    ''' Field order must match the Win32 RECT (left, top, right, bottom) for marshaling from lParam.
    ''' </summary>
    Private Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    Private vMostraAbas As Boolean = True
    Public Property PN_MostraAbas() As Boolean
        Get
            Return vMostraAbas
        End Get
        Set(ByVal value As Boolean)

            vMostraAbas = value
            If value = False Then
                ' Shrinks the headers to 1x1; True restores 20x20.
                Me.ItemSize = New Size(1, 1)
            Else
                Me.ItemSize = New Size(20, 20)
            End If
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' With the tabs hidden, widens the display rectangle the tab control asks for past the
        ' margins so pages cover the header area.
        If (m.Msg = TCM_ADJUSTRECT) And Not vMostraAbas Then
            Dim rc As RECT = CType(m.GetLParam(GetType(RECT)), RECT)
            rc.Left = rc.Left - Margin.Left - 1
            rc.Right = rc.Right + Margin.Right + 1
            ' The top grows furthest: with Margin 3 all round, Left 4 becomes 0 and Top 9 becomes
            ' 1.
            rc.Top = rc.Top - Margin.Top - 5
            rc.Bottom = rc.Bottom + Margin.Bottom + 2
            ' Writes the changed rectangle back into lParam before the base handler continues.
            StructureToPtr(rc, m.LParam, True)
        End If
        MyBase.WndProc(m)
    End Sub

End Class
