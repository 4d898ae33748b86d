''' <summary>
''' A serializable holder that groups a license connection, an implementation guide, a receiver, a
''' session, a screen and a password so they can be passed around as one object. Each property reads
''' and writes its own backing field with no checks or side effects. Every object field starts as
''' Nothing and the password as an empty string, so callers must set the members they need before
''' use. Serializing with a formatter that honours the attribute also requires each assigned field's
''' type to be serializable.
''' </summary>
<Serializable()> _
Public Class VarConnection
    Public Property Connection() As RCMLicense.Connection

        Get
            Return mConnection
        End Get
        Set(ByVal value As RCMLicense.Connection)
            mConnection = value
        End Set
    End Property
    Dim mConnection As RCMLicense.Connection = Nothing

    Public Property IGuide() As ImpGuide.IGuide

        Get
            Return mIGuide
        End Get
        Set(ByVal value As ImpGuide.IGuide)
            mIGuide = value
        End Set
    End Property
    Dim mIGuide As ImpGuide.IGuide = Nothing

    Public Property Receiver() As Receiver

        Get
            Return mReceiver
        End Get
        Set(ByVal value As Receiver)
            mReceiver = value
        End Set

    End Property
    Dim mReceiver As Receiver = Nothing

    Public Property Session() As CMLibrary.Session

        Get
            Return mSession
        End Get
        Set(ByVal value As CMLibrary.Session)
            mSession = value
        End Set

    End Property
    Dim mSession As CMLibrary.Session = Nothing

    Public Property Screen() As RCMLicense.Screen

        Get
            Return mScreen
        End Get
        Set(ByVal value As RCMLicense.Screen)
            mScreen = value
        End Set

    End Property
    Dim mScreen As RCMLicense.Screen = Nothing

    Public Property Password() As String

        Get
            Return mPassword
        End Get
        Set(ByVal value As String)
            mPassword = value
        End Set

    End Property
    Dim mPassword As String = String.Empty

End Class
