' Holds the front and back check images for a popup view, with ShowPopup controlling whether the
' popup is shown. The constructor assigns both images through their properties, so each assignment
' raises its change notification. After that, the images can be replaced at any time and bindings
' will update.
Imports System.Drawing
Imports System.Windows.Media.Imaging
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class CheckImagePopupVM : Inherits ViewModelBase

#Region "Constructor"
    ''' <summary>
    ''' Either image may be passed as Nothing; it is stored unchanged.
    ''' </summary>
    Public Sub New(frontimage As BitmapImage, backimage As BitmapImage)
        FrontCheckImage = frontimage
        BackCheckImage = backimage
    End Sub

#End Region


#Region "Other Properties"
    Public Property ShowPopup As Boolean
        Get
            Return Me.m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    
    Dim m_ShowPopup As Boolean
    Dim m_FrontCheckImage As BitmapImage
    Public Property FrontCheckImage As BitmapImage
        Get
            Return m_FrontCheckImage
        End Get
        Set(ByVal value As BitmapImage)
            m_FrontCheckImage = value
            RaisePropertyChanged("FrontCheckImage")
        End Set
    End Property


    Dim m_BackCheckImage As BitmapImage
    Public Property BackCheckImage As BitmapImage
        Get
            Return m_BackCheckImage
        End Get
        Set(ByVal value As BitmapImage)
            m_BackCheckImage = value
            RaisePropertyChanged("BackCheckImage")
        End Set
    End Property

#End Region


End Class
