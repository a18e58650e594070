''' <summary>
''' Models a transaction log as a three-level tree. The top object holds an array of Outlet, each
''' Outlet holds an array of Pos, and each Pos holds an array of Transactionlog entries. The nested
''' classes are only data holders with private backing fields and unchecked get/set properties. To
''' reach individual records, a reader walks oultlets, then poses, then transactionLog. Any level
''' may be Nothing until assigned, so callers must check each array before looping over it.
''' </summary>
Public Class ApiViewTransactionLogResult
    ''' <summary>
    ''' Arrays are reference types, so the getter hands out the stored array itself, and changing an
    ''' element through the returned value changes this object's contents too.
    ''' </summary>
    Dim _oultlets As Outlet()
    Public Property oultlets() As Outlet()
        Get
            Return _oultlets
        End Get
        Set(ByVal value As Outlet())
            _oultlets = value
        End Set
    End Property

    ''' <summary>
    ''' An Outlet carries only its outletId and its point-of-sale entries; no type in this tree
    ''' holds a merchant identifier.
    ''' </summary>
    Public Class Outlet

        Dim _outletId As String
        Public Property outletId() As String
            Get
                Return _outletId
            End Get
            Set(ByVal value As String)
                _outletId = value
            End Set
        End Property

        Dim _poses As Pos()
        Public Property poses() As Pos()
            Get
                Return _poses
            End Get
            Set(ByVal value As Pos())
                _poses = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Pos is declared beside Outlet rather than inside it, so outside code names it
    ''' ApiViewTransactionLogResult.Pos.
    ''' </summary>
    Public Class Pos

        Dim _posId As String
        Public Property posId() As String
            Get
                Return _posId
            End Get
            Set(ByVal value As String)
                _posId = value
            End Set
        End Property

        Dim _transactionLog As Transactionlog()
        Public Property transactionLog() As Transactionlog()
            Get
                Return _transactionLog
            End Get
            Set(ByVal value As Transactionlog())
                _transactionLog = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Each entry repeats the transaction fields of ApiViewSingleTransactionResult but has no
    ''' merchant, outlet or POS ids, since its position under an Outlet and Pos supplies those. As
    ''' there, amount is a Single and transactionTime a Date.
    ''' </summary>
    Public Class Transactionlog
        Dim _posRefNum As String
        Public Property posRefNum() As String
            Get
                Return _posRefNum
            End Get
            Set(ByVal value As String)
                _posRefNum = value
            End Set
        End Property

        Dim _transactionType As String
        Public Property transactionType() As String
            Get
                Return _transactionType
            End Get
            Set(ByVal value As String)
                _transactionType = value
            End Set
        End Property

        Dim _amount As Single
        Public Property amount() As Single
            Get
                Return _amount
            End Get
            Set(ByVal value As Single)
                _amount = value
            End Set
        End Property

        ''' <summary>
        ''' Date is a value type, so an unset transactionTime reads back as year 1 rather than
        ''' Nothing.
        ''' </summary>
        Dim _transactionTime As Date
        Public Property transactionTime() As Date
            Get
                Return _transactionTime
            End Get
            Set(ByVal value As Date)
                _transactionTime = value
            End Set
        End Property

        Dim _boostRefNum As String
        Public Property boostRefNum() As String
            Get
                Return _boostRefNum
            End Get
            Set(ByVal value As String)
                _boostRefNum = value
            End Set
        End Property

        Dim _customerLast4DigitMSISDN As String
        Public Property customerLast4DigitMSISDN() As String
            Get
                Return _customerLast4DigitMSISDN
            End Get
            Set(ByVal value As String)
                _customerLast4DigitMSISDN = value
            End Set
        End Property

        Dim _transactionStatus As String
        Public Property transactionStatus() As String
            Get
                Return _transactionStatus
            End Get
            Set(ByVal value As String)
                _transactionStatus = value
            End Set
        End Property
    End Class

End Class
