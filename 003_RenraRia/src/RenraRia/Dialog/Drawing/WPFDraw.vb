' Hosts WPF drawing inside a Windows Forms control by attaching an HwndTarget to the control's
' window handle and making a DrawingVisual its root. On each Rendering tick of that target, the
' visual is reopened and subscribers draw into it through the Draw events, in background, content
' and foreground order, optionally interleaved with GDI+ Paint events. The target is created once
' the control has a handle, and is rebuilt or torn down as the handle is created, destroyed or the
' control becomes visible. A lock serialises creation and destruction, and disposing the control
' disposes this object too.
Imports System.Windows.Media

Namespace RenraRia.Dialog.Drawing

    Public Class WPFDraw
        Implements IDisposable

        ''' <summary>
        ''' Bound to the control's current handle, so it must be rebuilt whenever that handle
        ''' changes; Nothing means no rendering happens.
        ''' </summary>
        Protected WithEvents _Target As System.Windows.Interop.HwndTarget
        Protected WithEvents _Control As System.Windows.Forms.Control
        ''' <summary>
        ''' Root visual of the target; every frame replaces its whole content through RenderOpen.
        ''' </summary>
        Protected WithEvents _DV As System.Windows.Media.DrawingVisual
        ''' <summary>
        ''' When True, each frame also raises the Paint events with a GDI+ Graphics for the
        ''' control's window.
        ''' </summary>
        Public Property UseAlsoGDIPlus As Boolean = False
        ''' <summary>
        ''' Guards the swap of _Target between CreateDrawingSource and DestroyDrawingSource; Monitor
        ''' locks are reentrant, so the nested call from CreateDrawingSource does not block.
        ''' </summary>
        Private oSyncObject As New Object

        Public Class WPFPaintEventArgs
            Inherits System.EventArgs

            ' Variables
            Protected _DrawingContext As System.Windows.Media.DrawingContext
            Protected _Control As System.Windows.Forms.Control
            Protected _DV As System.Windows.Media.DrawingVisual
            Protected _DrawingSource As System.Windows.Interop.HwndSource

            Public Sub New(ByVal DrawingContext As System.Windows.Media.DrawingContext, ByVal Control As System.Windows.Forms.Control, ByVal DV As System.Windows.Media.DrawingVisual)
                _DrawingContext = DrawingContext
                _Control = Control
                _DV = DV
            End Sub

            Public ReadOnly Property DrawingContext() As System.Windows.Media.DrawingContext
                Get
                    Return _DrawingContext
                End Get
            End Property

            Public ReadOnly Property Control() As System.Windows.Forms.Control
                Get
                    Return _Control
                End Get
            End Property

            Public ReadOnly Property DrawingVisual() As System.Windows.Media.DrawingVisual
                Get
                    Return _DV
                End Get
            End Property

        End Class

        ''' <summary>
        ''' The Paint events carry GDI+ arguments and the Draw events carry WPF arguments; within
        ''' one frame, background handlers run before content handlers, which run before foreground
        ''' handlers.
        ''' </summary>
        Public Event PaintBackground(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Public Event PaintContent(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Public Event PaintForeGround(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Public Event DrawBackground(ByVal sender As Object, ByVal e As WPFPaintEventArgs)
        Public Event DrawContent(ByVal sender As Object, ByVal e As WPFPaintEventArgs)
        Public Event DrawForeGround(ByVal sender As Object, ByVal e As WPFPaintEventArgs)

        ''' <summary>
        ''' If the handle does not exist yet, the target is created later by the HandleCreated or
        ''' VisibleChanged handlers.
        ''' </summary>
        Public Sub New(ByVal Control As System.Windows.Forms.Control)

            _Control = Control

            If _Control.IsHandleCreated Then
                CreateDrawingSource()
            End If
        End Sub

        ''' <summary>
        ''' Runs once per WPF composition frame while the target exists.
        ''' </summary>
        Private Sub Target_Rendering(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Target.Rendering

            ' If the control is not visible then we have nothing to paint ...
            If Not _Control.Visible Then
                Exit Sub
            End If

            Dim args As System.Windows.Media.RenderingEventArgs = e

            args = Nothing

            ' We just need to Draw to the DrawingContext within
            ' the provided DrawingVisual object using WPF.
            Using myDrawingContext As System.Windows.Media.DrawingContext = _DV.RenderOpen()

                Try

                    ' Create the WPFPaintEventArgs and pass it to the events ...
                    Dim myPE As New WPFPaintEventArgs(myDrawingContext, _Control, _DV)

                    If _UseAlsoGDIPlus = True Then

                        ' Get a Graphics Object
                        Using myGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromHwndInternal(_Control.Handle)

                            Dim myPEGDI As New System.Windows.Forms.PaintEventArgs(myGraphics, _Control.ClientRectangle)
                            RaiseEvent DrawBackground(_Control, myPE)
                            RaiseEvent PaintBackground(_Control, myPEGDI)
                            RaiseEvent DrawContent(_Control, myPE)
                            RaiseEvent PaintContent(_Control, myPEGDI)
                            RaiseEvent DrawForeGround(_Control, myPE)
                            RaiseEvent PaintForeGround(_Control, myPEGDI)
                        End Using

                    Else
                        RaiseEvent DrawBackground(_Control, myPE)
                        RaiseEvent DrawContent(_Control, myPE)
                        RaiseEvent DrawForeGround(_Control, myPE)
                    End If

                Finally

                    ' Closing the context commits what the handlers drew into _DV, and it also
                    ' runs when a handler throws.
                    myDrawingContext.Close()

                End Try

            End Using

        End Sub

        ''' <summary>
        ''' Any existing target is destroyed first, so only one target per handle exists. If the
        ''' HwndTarget cannot be created, the method returns with _Target left Nothing and no visual
        ''' attached.
        ''' </summary>
        Private Sub CreateDrawingSource()

            Dim objException As InvalidOperationException

            SyncLock oSyncObject
                If _Target IsNot Nothing Then
                    DestroyDrawingSource()
                End If

                Try
                    _Target = New Windows.Interop.HwndTarget(_Control.Handle)
                Catch objException
                    Exit Sub
                End Try
            End SyncLock

            ' Setup our background color...
            With _Control.BackColor
                ' Copies the ARGB components unchanged; for example, a BackColor of (255, 240,
                ' 240, 240) becomes the WPF colour (255, 240, 240, 240).
                _Target.BackgroundColor = Windows.Media.Color.FromArgb(.A, .R, .G, .B)
            End With

            ' Create the DrawingVisual - the holder of our drawing;
            ' Pass the visual to the compositon target...
            _DV = New System.Windows.Media.DrawingVisual
            ' Setting RootVisual is what makes the target compose this visual into the window.
            _Target.RootVisual = _DV

        End Sub

        Private Sub DestroyDrawingSource()

            Try
                SyncLock oSyncObject
                    If Not _Target Is Nothing Then
                        _Target.Dispose()
                        ' Clearing the field lets VisibleChanged detect that a new target is
                        ' needed.
                        _Target = Nothing
                    End If
                End SyncLock
            Catch ex As Exception

            End Try
        End Sub

        Private disposedValue As Boolean

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    DestroyDrawingSource()
                    ' Because _Control is WithEvents, assigning Nothing also unhooks the control
                    ' event handlers below.
                    _Control = Nothing
                End If
            End If
            disposedValue = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private Sub _Control_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Control.Disposed
            DestroyDrawingSource()
            ' Skips a second Dispose when this object was already disposed before the control.
            If disposedValue Then
                Exit Sub
            End If
            Dispose()
        End Sub

        Private Sub _Control_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Control.HandleCreated
            ' A hidden control gets its target later, from VisibleChanged.
            If Not _Control.Visible Then
                Exit Sub
            End If
            DestroyDrawingSource()
            CreateDrawingSource()
        End Sub

        Private Sub _Control_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Control.HandleDestroyed
            ' The old handle is gone, so the target attached to it can no longer be used.
            DestroyDrawingSource()
        End Sub

        Private Sub _Control_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Control.Resize
        End Sub

        Private Sub _Control_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Control.VisibleChanged
            ' Covers a control that got its handle while hidden; the _Target check avoids
            ' rebuilding a live target.
            If _Control.Visible AndAlso _Control.IsHandleCreated AndAlso _Target Is Nothing Then
                CreateDrawingSource()
            End If
        End Sub

    End Class

End Namespace
