' A plain record for one food entry: the Desc and Port strings, two Long values (Record and
' Weight) and twelve Single values. Each is read and written through a property that stores the
' value as given, with no checks. CopyTo and CopyFrom move every field between two instances.
' ProcString renders most of the fields as lines of text.
Namespace KR
Public Class FoodItem
    ''' <summary>
    ''' mdesc starts empty while mport starts as Nothing; both read as empty text when joined with
    ''' &amp; in ProcString.
    ''' </summary>
    Private mdesc As String = ""
    Private mport As String
    Private mcal As Single
    Private mpro As Single
    Private msod As Single
    Private mfib As Single
    Private mcho As Single
    Private mcrb As Single
    Private mfat As Single
    Private msug As Single
    ''' <summary>
    ''' Record and Weight are Long, unlike the Single values around them.
    ''' </summary>
    Private mrecord As Long
    Private mweight As Long
    Private mpoly As Single
    Private msat As Single
    Private mmono As Single
    Private mrefu As Single
    
    Property Sug() As Single
        Get
            Return msug
        End Get
        Set(ByVal Value As Single)
            msug = Value
        End Set
    End Property
    Property Weight() As Long
        Get
            Return mweight
        End Get
        Set(ByVal Value As Long)
            mweight = Value
        End Set
    End Property
    Property Record() As Long
        Get
            Return mrecord
        End Get
        Set(ByVal Value As Long)
            mrecord = Value
        End Set
    End Property
    Property Refu() As Single
        Get
            Return mrefu
        End Get
        Set(ByVal Value As Single)
            mrefu = Value
        End Set
    End Property
    Property Sat() As Single
        Get
            Return msat
        End Get
        Set(ByVal Value As Single)
            msat = Value
        End Set
    End Property
    Property Mono() As Single
        Get
            Return mmono
        End Get
        Set(ByVal Value As Single)
            mmono = Value
        End Set
    End Property
    Property Poly() As Single
        Get
            Return mpoly
        End Get
        Set(ByVal Value As Single)
            mpoly = Value
        End Set
    End Property
    Public Property Fat() As Single
        Get
            Return mfat
        End Get
        Set(ByVal Value As Single)
            mfat = Value
        End Set
    End Property
    Public Property Crb() As Single
        Get
            Return mcrb
        End Get
        Set(ByVal Value As Single)
            mcrb = Value
        End Set
    End Property


    Public Property Cho() As Single
        Get
            Return mcho
        End Get
        Set(ByVal Value As Single)
            mcho = Value
        End Set
    End Property
    Public Property Fib() As Single
        Get
            Return mfib
        End Get
        Set(ByVal Value As Single)
            mfib = Value
        End Set
    End Property
    Public Property Sod() As Single
        Get
            Return msod
        End Get
        Set(ByVal Value As Single)
            msod = Value
        End Set
    End Property
    Public Property Pro() As Single
        Get
            Return mpro
        End Get
        Set(ByVal Value As Single)
            mpro = Value
        End Set
    End Property
    Public Property Cal() As Single
        Get
            Return mcal
        End Get
        Set(ByVal Value As Single)
            mcal = Value
        End Set
    End Property
    Public Property Desc() As String
        Get
            Return mdesc
        End Get
        Set(ByVal Value As String)
            mdesc = Value
        End Set
    End Property
    Public Property Port() As String
        Get
            Return mport
        End Get
        Set(ByVal Value As String)
            mport = Value
        End Set
    End Property
    ''' <summary>
    ''' Writes all sixteen private fields straight into item, bypassing its properties. A field
    ''' added to the class must also be added here and in CopyFrom, or copies will keep item's old
    ''' value for it.
    ''' </summary>
    Sub CopyTo(ByVal item As FoodItem)
        item.mdesc = mdesc
        item.mport = mport
        item.mcal = mcal
        item.mcrb = mcrb
        item.msod = msod
        item.mfib = mfib
        item.mfat = mfat
        item.mcho = mcho
        item.msug = msug
        item.mrecord = mrecord
        item.mweight = mweight
        item.mpro = mpro
        item.msat = msat
        item.mpoly = mpoly
        item.mmono = mmono
        item.mrefu = mrefu
    End Sub
    ''' <summary>
    ''' Mirror of CopyTo: pulls every field from item into this instance, overwriting all current
    ''' values.
    ''' </summary>
    Sub CopyFrom(ByVal item As FoodItem)
        mdesc = item.mdesc
        mport = item.mport
        mcal = item.mcal
        mcrb = item.mcrb
        msod = item.msod
        mfib = item.mfib
        mfat = item.mfat
        mcho = item.mcho
        msug = item.msug
        mrecord = item.mrecord
        mweight = item.mweight
        mpro = item.mpro
        msat = item.msat
        mpoly = item.mpoly
        mmono = item.mmono
        mrefu = item.mrefu
    End Sub
    
    ''' <summary>
    ''' Builds one line per value, each ending in vbCrLf: Desc, Port, then eleven numeric values.
    ''' Record, Weight and Refu are not included. For example, Desc "Apple" with Port unset and Cal
    ''' 52 gives "Apple", then an empty line, then "Cal=52".
    ''' </summary>
    Property ProcString() As String
        Get
            Dim t As String
            t = Desc & vbCrLf
            t += Port & vbCrLf
            ' Single.ToString uses the current culture, so the decimal separator in this text can
            ' differ between machines.
            t = t & "Cal=" & Cal.ToString() & vbCrLf
            t = t & "Fat=" & Fat.ToString() & vbCrLf
            t = t & "Cho=" & Cho.ToString() & vbCrLf
            t = t & "Sod=" & Sod.ToString() & vbCrLf
            t = t & "Crb=" & Crb.ToString() & vbCrLf
            t = t & "Fib=" & Fib.ToString() & vbCrLf
            t = t & "Pro=" & Pro.ToString() & vbCrLf
            t = t & "Sug=" & Sug.ToString() & vbCrLf
            t = t & "Sat=" & Sat.ToString() & vbCrLf
            ' The labels Mon and Pol differ from the property names Mono and Poly, so anything
            ' reading this text must match the labels as written here.
            t = t & "Mon=" & Mono.ToString() & vbCrLf
            t = t & "Pol=" & Poly.ToString() & vbCrLf
            Return t
        End Get
        Set(ByVal Value As String)

        End Set
    End Property
End Class
End Namespace
