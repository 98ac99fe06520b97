' Stand-in for the phone's soft keyboard (Microsoft.WindowsCE.Forms.InputPanel), which only a
' Windows Mobile device has. It holds the members the program uses and shows no keyboard.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.WindowsCE.Forms
    Public Class InputPanel
        Private m_bEnabled As Boolean

        Public Event EnabledChanged As EventHandler

        Public Property Enabled() As Boolean
            Get
                Return m_bEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_bEnabled = Value
                RaiseEvent EnabledChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>
        ''' The keyboard's area: the bottom quarter of the primary screen, full width.
        ''' </summary>
        Public ReadOnly Property Bounds() As Rectangle
            Get
                Dim rScreen As Rectangle = Screen.PrimaryScreen.Bounds
                Return New Rectangle(0, rScreen.Height - rScreen.Height \ 4, rScreen.Width, rScreen.Height \ 4)
            End Get
        End Property
    End Class
End Namespace
