Imports System.Xml.Serialization
Imports Leadtools
Imports Leadtools.Drawing
Imports Leadtools.Codecs
Imports Leadtools.Multimedia
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports System.Windows.Media.Animation
Imports System.ComponentModel

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Wraps a raw window handle so it can be passed wherever a Windows Forms API asks for an
    ''' IWin32Window, such as an owner argument.
    ''' </summary>
    Public Class WindowWrapper
        Implements System.Windows.Forms.IWin32Window
        Public Sub New(ByVal handle As IntPtr)
            _hwnd = handle
        End Sub

        Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return _hwnd
            End Get
        End Property

        ''' <summary>
        ''' Set once by the constructor and only read afterwards, so Handle returns the same value
        ''' for the life of the wrapper.
        ''' </summary>
        Private _hwnd As IntPtr
    End Class

#Region "列挙型"
    Private Enum DblClickOpeEnum
        Source
        Edit
    End Enum

    Private Enum SavePictureEnum
        Photo
        Dental
        Panorama
        Cephlo
        CT
        Other
    End Enum

#End Region

End Class
