' Stands in for ComponentOne's C1.Win.C1Sizer.C1SizerLight component, which no registry serves.
' Only the members the kiosk calls: while Enabled it rescales its form's controls (positions,
' sizes and, unless ResizeFonts is False, fonts) in proportion when the form is resized.
Option Strict Off
Option Explicit On

Imports System.ComponentModel

Namespace C1.Win.C1Sizer

    ''' <summary>
    ''' Keeps the layout its form had when it was taken (at EndInit and each time Enabled turns
    ''' True) and scales every control from it by the form's new client size.
    ''' </summary>
    Public Class C1SizerLight
        Inherits Component
        Implements ISupportInitialize

        Private Structure Layout
            Public Bounds As RectangleF
            Public FontSize As Single
        End Structure

        Private moForm As Form
        Private mbEnabled As Boolean = True
        Private mbResizing As Boolean = False
        Private moBaseSize As SizeF
        Private mdScaleX As Double = 1
        Private mdScaleY As Double = 1
        Private ReadOnly moLayout As New Dictionary(Of Control, Layout)

        Public Sub New(ByVal poContainer As IContainer)
            poContainer.Add(Me)
        End Sub

        Public Property ResizeFonts As Boolean = True

        ''' <summary>Turning it back on takes the form's present layout as the one to scale from.</summary>
        Public Property Enabled As Boolean
            Get
                Return mbEnabled
            End Get
            Set(ByVal value As Boolean)
                If value AndAlso Not mbEnabled Then TakeLayout()
                mbEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Attaches the sizer to its form. pbValue is the form's AutoResize setting (fit the form to
        ''' the screen it was designed on); the kiosk sizes its forms itself, so it changes nothing.
        ''' </summary>
        Public Sub SetAutoResize(ByVal poForm As Form, ByVal pbValue As Boolean)
            If moForm IsNot Nothing Then RemoveHandler moForm.Resize, AddressOf Form_Resize
            moForm = poForm
            AddHandler moForm.Resize, AddressOf Form_Resize
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            TakeLayout()
        End Sub

        Private Sub TakeLayout()
            If moForm Is Nothing Then Exit Sub
            moBaseSize = moForm.ClientSize
            mdScaleX = 1
            mdScaleY = 1
            moLayout.Clear()
            TakeLayout(moForm.Controls)
        End Sub

        Private Sub TakeLayout(ByVal poControls As Control.ControlCollection)
            For Each oControl As Control In poControls
                moLayout(oControl) = New Layout With {.Bounds = oControl.Bounds, .FontSize = oControl.Font.Size}
                TakeLayout(oControl.Controls)
            Next
        End Sub

        Private Sub Form_Resize(ByVal sender As Object, ByVal e As EventArgs)
            If Not mbEnabled OrElse mbResizing Then Exit Sub
            Dim oSize As Size = moForm.ClientSize
            If moBaseSize.Width <= 0 OrElse moBaseSize.Height <= 0 OrElse oSize.Width <= 0 OrElse oSize.Height <= 0 Then Exit Sub
            If moForm.AutoScaleMode <> AutoScaleMode.None AndAlso moForm.AutoScaleDimensions <> moForm.CurrentAutoScaleDimensions Then
                ' The form's own font scaling (AutoScaleMode) is moving and sizing the controls
                ' itself: the layout only takes it in.
                Dim dX As Double = oSize.Width / (moBaseSize.Width * mdScaleX)
                Dim dY As Double = oSize.Height / (moBaseSize.Height * mdScaleY)
                For Each oControl As Control In New List(Of Control)(moLayout.Keys)
                    Dim uLayout As Layout = moLayout(oControl)
                    With uLayout.Bounds
                        uLayout.Bounds = New RectangleF(CSng(.X * dX), CSng(.Y * dY), CSng(.Width * dX), CSng(.Height * dY))
                    End With
                    moLayout(oControl) = uLayout
                Next
                moBaseSize = New SizeF(CSng(moBaseSize.Width * dX), CSng(moBaseSize.Height * dY))
                Exit Sub
            End If
            mbResizing = True
            Try
                mdScaleX = oSize.Width / moBaseSize.Width
                mdScaleY = oSize.Height / moBaseSize.Height
                moForm.SuspendLayout()
                ScaleControls(moForm.Controls)
                moForm.ResumeLayout(True)
            Finally
                mbResizing = False
            End Try
        End Sub

        ''' <summary>Parents before children; a control added since the layout was taken joins it as it stands now.</summary>
        Private Sub ScaleControls(ByVal poControls As Control.ControlCollection)
            For Each oControl As Control In poControls
                Dim uLayout As Layout
                If Not moLayout.TryGetValue(oControl, uLayout) Then
                    Dim oNow As Rectangle = oControl.Bounds
                    uLayout = New Layout With {.Bounds = New RectangleF(CSng(oNow.X / mdScaleX), CSng(oNow.Y / mdScaleY), CSng(oNow.Width / mdScaleX), CSng(oNow.Height / mdScaleY)), .FontSize = CSng(oControl.Font.Size / If(ResizeFonts, Math.Min(mdScaleX, mdScaleY), 1))}
                    moLayout(oControl) = uLayout
                End If
                With uLayout.Bounds
                    oControl.Bounds = New Rectangle(CInt(.X * mdScaleX), CInt(.Y * mdScaleY), CInt(.Width * mdScaleX), CInt(.Height * mdScaleY))
                End With
                If ResizeFonts Then
                    Dim sgSize As Single = CSng(uLayout.FontSize * Math.Min(mdScaleX, mdScaleY))
                    If sgSize > 0 AndAlso Math.Abs(oControl.Font.Size - sgSize) > 0.01 Then
                        Dim oFont As Font = oControl.Font
                        oControl.Font = New Font(oFont.FontFamily, sgSize, oFont.Style, oFont.Unit, oFont.GdiCharSet, oFont.GdiVerticalFont)
                    End If
                End If
                ScaleControls(oControl.Controls)
            Next
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso moForm IsNot Nothing Then RemoveHandler moForm.Resize, AddressOf Form_Resize
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
