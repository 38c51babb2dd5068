''' <summary>
''' Holds the settings for one message: a text and a title, an integer, a link string, and a set of
''' boolean switches. Every property simply reads or writes its backing field with no checks, so any
''' value is accepted, including Nothing for the strings. Strings start empty, the integer starts at
''' 0, and every boolean starts as False, whether set explicitly or by the language default. Nothing
''' in this class acts on the flags; their effect depends entirely on the code that reads them.
''' </summary>
Public Class MessageClass
    Private _Message As String = ""
    Private _Title As String = ""
    Private _DontShowBox As Boolean = False
    Private _DontShowID As Integer = 0
    Private _Upgrade As Boolean
    Private _URLFlg As Boolean = False
    Private _URL As String = ""
    Private _YukokigenEncyoFlg As Boolean = False
    Private _TrialFlg As Boolean
    Private _NoSaveFlg As Boolean
    Private _AutoBackUpErrorFlg As Boolean
    Private _CloudBackUpErrorFlg As Boolean '###J5004

    Private _AppEndFlg As Boolean = False

    Public Property Message() As String
        Get
            Return _Message
        End Get
        Set(ByVal Value As String)
            _Message = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal Value As String)
            _Title = Value
        End Set
    End Property

    Public Property DontShowBox() As Boolean
        Get
            Return _DontShowBox
        End Get
        Set(ByVal Value As Boolean)
            _DontShowBox = Value
        End Set
    End Property

    Public Property DontShowID() As Integer
        Get
            Return _DontShowID
        End Get
        Set(ByVal Value As Integer)
            _DontShowID = Value
        End Set
    End Property

    Public Property Upgrade() As Boolean
        Get
            Return _Upgrade
        End Get
        Set(ByVal Value As Boolean)
            _Upgrade = Value
        End Set
    End Property

    Public Property URLFlg() As Boolean
        Get
            Return _URLFlg
        End Get
        Set(ByVal Value As Boolean)
            _URLFlg = Value
        End Set
    End Property

    Public Property URL() As String
        Get
            Return _URL
        End Get
        Set(ByVal Value As String)
            _URL = Value
        End Set
    End Property

    Public Property YukokigenEncyoFlg() As Boolean
        Get
            Return _YukokigenEncyoFlg
        End Get
        Set(ByVal Value As Boolean)
            _YukokigenEncyoFlg = Value
        End Set
    End Property
    Public Property TrialFlg() As Boolean
        Get
            Return _TrialFlg
        End Get
        Set(ByVal value As Boolean)
            _TrialFlg = value
        End Set
    End Property

    Public Property NoSaveFlg() As Boolean
        Get
            Return _NoSaveFlg
        End Get
        Set(ByVal value As Boolean)
            _NoSaveFlg = value
        End Set
    End Property
    Public Property AutoBackUpErrorFlg() As Boolean
        Get
            Return _AutoBackUpErrorFlg
        End Get
        Set(ByVal value As Boolean)
            _AutoBackUpErrorFlg = value
        End Set
    End Property

    Public Property CloudBackUpErrorFlg() As Boolean
        Get
            Return _CloudBackUpErrorFlg
        End Get
        Set(ByVal value As Boolean)
            _CloudBackUpErrorFlg = value
        End Set
    End Property

    Public Property AppEndFlg() As Boolean
        Get
            Return _AppEndFlg
        End Get
        Set(ByVal Value As Boolean)
            _AppEndFlg = Value
        End Set
    End Property
End Class
