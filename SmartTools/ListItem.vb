Namespace SmartTools

    ''' <summary>
    ''' Pairs a display string with an integer key. Because ToString returns the string, any list
    ''' that shows items through ToString displays Value, while ID travels with the item for lookup.
    ''' </summary>
    Public Class ListItem
        Private mValue As String
        Private mID As Integer

        Public Sub New(ByVal strValue As String, ByVal intID As Integer)
            mValue = strValue
            mID = intID

        End Sub
        ''' <summary>
        ''' Empty item: Value is "" and ID is 0.
        ''' </summary>
        Public Sub New()
            mValue = ""
            mID = 0

        End Sub

        Public Property ID() As Integer
            Get
                Return mID
            End Get
            Set(ByVal Value As Integer)
                mID = Value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return mValue
            End Get
            Set(ByVal Value As String)
                mValue = Value
            End Set
        End Property


        ''' <summary>
        ''' Assigning to the function name sets the return value.
        ''' </summary>
        Public Overrides Function ToString() As String
            ToString = mValue
        End Function

    End Class

    ''' <summary>
    ''' Same pairing as ListItem but with a string key; the parameterless constructor sets both to
    ''' empty strings.
    ''' </summary>
    Public Class ListItemTxt
        Private mValue As String
        Private mID As String

        Public Sub New(ByVal strValue As String, ByVal strID As String)
            mValue = strValue
            mID = strID

        End Sub
        Public Sub New()
            mValue = ""
            mID = ""

        End Sub

        Public Property ID() As String
            Get
                Return mID
            End Get
            Set(ByVal Value As String)
                mID = Value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return mValue
            End Get
            Set(ByVal Value As String)
                mValue = Value
            End Set
        End Property


        Public Overrides Function ToString() As String
            ToString = mValue
        End Function

    End Class


End Namespace
