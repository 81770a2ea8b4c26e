''' <summary>
''' Lets a WPF window own the Windows Forms dialogs that it opens.
''' </summary>
Module WindowExtensions

    ''' <summary>
    ''' Returns the window's handle as the owner that a Windows Forms ShowDialog takes.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetIWin32Window(ByVal Window As System.Windows.Window) As System.Windows.Forms.IWin32Window
        Return New WindowOwner(New System.Windows.Interop.WindowInteropHelper(Window).Handle)
    End Function

    ''' <summary>
    ''' A window handle seen as a Windows Forms owner.
    ''' </summary>
    Private Class WindowOwner
        Implements System.Windows.Forms.IWin32Window

        Public ReadOnly Property Handle As IntPtr Implements System.Windows.Forms.IWin32Window.Handle

        Public Sub New(ByVal WindowHandle As IntPtr)
            Handle = WindowHandle
        End Sub
    End Class

End Module
