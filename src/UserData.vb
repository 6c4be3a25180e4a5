''' <summary>
''' Holds one user's record: an integer ID, a full name, an email and ten byte arrays arranged as
''' five numbered pairs, each pair with an ISO and an ANSII slot. Each property reads or writes its
''' backing field directly with no checks, so any value, including Nothing, is accepted.
''' </summary>
Public Class UserData

    ''' <summary>
    ''' Stays 0 until ID is set, and nothing here keeps IDs unique or positive.
    ''' </summary>
    Private _id As Integer
    ''' <summary>
    ''' Both strings start as Nothing, so callers should check before calling string methods on
    ''' FullName or Email.
    ''' </summary>
    Private _fullname As String
    Private _email As String
    ''' <summary>
    ''' Every byte-array slot starts as Nothing, and the class never requires both slots of a
    ''' numbered pair to be filled.
    ''' </summary>
    Private _BioDataISO1 As Byte()
    Private _BioDataANSII1 As Byte()
    Private _BioDataISO2 As Byte()
    Private _BioDataANSII2 As Byte()
    Private _BioDataISO3 As Byte()
    Private _BioDataANSII3 As Byte()
    Private _BioDataISO4 As Byte()
    Private _BioDataANSII4 As Byte()
    Private _BioDataISO5 As Byte()
    Private _BioDataANSII5 As Byte()

    Public Property ID() As Integer
        Get
            Return (_id)
        End Get
        Set
            Me._id = Value
        End Set
    End Property

    Public Property FullName() As String
        Get
            Return (_fullname)
        End Get
        Set
            Me._fullname = Value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return (_email)
        End Get
        Set
            Me._email = Value
        End Set
    End Property

    Public Property BioDataISO1() As Byte()
        Get
            Return (_BioDataISO1)
        End Get
        Set
            ' The setter keeps the caller's array reference without copying it, so later changes
            ' to that array show through the getter. Every byte-array setter behaves this way.
            Me._BioDataISO1 = Value
        End Set
    End Property

    Public Property BioDataANSII1() As Byte()
        Get
            Return (_BioDataANSII1)
        End Get
        Set
            Me._BioDataANSII1 = Value
        End Set
    End Property

    Public Property BioDataISO2() As Byte()
        Get
            Return (_BioDataISO2)
        End Get
        Set
            Me._BioDataISO2 = Value
        End Set
    End Property

    Public Property BioDataANSII2() As Byte()
        Get
            Return (_BioDataANSII2)
        End Get
        Set
            Me._BioDataANSII2 = Value
        End Set
    End Property

    Public Property BioDataISO3() As Byte()
        Get
            Return (_BioDataISO3)
        End Get
        Set
            Me._BioDataISO3 = Value
        End Set
    End Property

    Public Property BioDataANSII3() As Byte()
        Get
            Return (_BioDataANSII3)
        End Get
        Set
            Me._BioDataANSII3 = Value
        End Set
    End Property

    Public Property BioDataISO4() As Byte()
        Get
            Return (_BioDataISO4)
        End Get
        Set
            Me._BioDataISO4 = Value
        End Set
    End Property

    Public Property BioDataANSII4() As Byte()
        Get
            Return (_BioDataANSII4)
        End Get
        Set
            Me._BioDataANSII4 = Value
        End Set
    End Property

    Public Property BioDataISO5() As Byte()
        Get
            Return (_BioDataISO5)
        End Get
        Set
            Me._BioDataISO5 = Value
        End Set
    End Property

    ''' <summary>
    ''' The slots are separate properties rather than a collection, so code that handles all five
    ''' pairs must name each of the ten properties.
    ''' </summary>
    Public Property BioDataANSII5() As Byte()
        Get
            Return (_BioDataANSII5)
        End Get
        Set
            Me._BioDataANSII5 = Value
        End Set
    End Property

End Class
