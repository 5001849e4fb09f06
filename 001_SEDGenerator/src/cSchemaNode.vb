''' <summary>
''' Sorted by pos and matched against "group.field" strings.
''' </summary>
Public Class cSchemaNode
    Implements IComparable

    ''' <summary>
    ''' This is the only key used when a node is compared with another node, so two nodes with equal
    ''' pos compare as 0 whatever their group and field.
    ''' </summary>
    Protected m_pos As Integer
    Protected m_groupname, m_fieldname As String
    ''' <summary>
    ''' The constructor does not set these, so format stays Nothing and the two mandatory flags
    ''' below stay False until their properties are assigned.
    ''' </summary>
    Protected m_format As String
    Protected m_optiongroup As Boolean
    Protected m_groupmanda, m_fieldmanda As Boolean

    Public Sub New(ByVal ppos As Integer, ByVal pgroupname As String, ByVal pfieldname As String, ByVal poptiongroup As Boolean)
        MyBase.New()
        m_pos = ppos
        m_groupname = pgroupname
        m_fieldname = pfieldname
        m_optiongroup = poptiongroup
    End Sub


    ''' <summary>
    ''' Against a node this gives an ordering by pos. Against a string it only reports a match, not
    ''' an order: for a node with group A and field B, "A.B" gives 0, "A.C" gives 10 and "X.B" gives
    ''' -10.
    ''' </summary>
    Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim lsLeftValue As String

        If TypeOf obj Is cSchemaNode Then
            Dim node As cSchemaNode = CType(obj, cSchemaNode)

            ' Integer.CompareTo gives a negative number, 0 or a positive number, so sorting a list
            ' of nodes orders them by ascending pos.
            Return Me.m_pos.CompareTo(node.m_pos)

        ElseIf TypeOf obj Is String Then
            Dim lsRightValue As String
            Dim posibleNode As String

            posibleNode = Convert.ToString(obj)
            ' "Grupo.Campo" splits into "Grupo" and "Campo". Any later separators stay in the
            ' field. A string with no separator throws, because IndexOf returns -1.
            lsLeftValue = posibleNode.Substring(0, posibleNode.IndexOf(CONST_FIELDS_SEPARATOR))
            lsRightValue = posibleNode.Substring(posibleNode.IndexOf(CONST_FIELDS_SEPARATOR) + 1)

            ' String.CompareTo is case-sensitive and culture-aware, and a node whose group or
            ' field is Nothing can throw here instead of returning a result.
            If Me.m_groupname.CompareTo(lsLeftValue) = 0 Then
                If Me.m_fieldname.CompareTo(lsRightValue) = 0 Then
                    Return 0
                Else
                    Return 10
                End If
            Else
                Return -10
            End If

        Else
            ' Nothing also lands here, since TypeOf is False for it, so comparing with Nothing
            ' throws.
            Throw New ArgumentException("objeto no es un nodo")
        End If

    End Function

    ''' <summary>
    ''' True only for a matching "group.field" string. A node never equals another node, not even
    ''' itself.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean


        ' Unlike CompareTo, which throws for Nothing, this returns False.
        If obj Is Nothing Then Return False

        If TypeOf obj Is String Then
            Dim lsGroupValue, lsFieldValue As String
            Dim posibleNode As String
            posibleNode = Convert.ToString(obj)
            ' This splits the same way as CompareTo, so a string without the separator throws
            ' rather than returning False.
            lsGroupValue = posibleNode.Substring(0, posibleNode.IndexOf(CONST_FIELDS_SEPARATOR))
            lsFieldValue = posibleNode.Substring(posibleNode.IndexOf(CONST_FIELDS_SEPARATOR) + 1)

            If Me.m_groupname.CompareTo(lsGroupValue) = 0 Then
                If Me.m_fieldname.CompareTo(lsFieldValue) = 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Changing pos changes how this node sorts against other nodes; only group and field decide
    ''' string matches.
    ''' </summary>
    Public Property pos() As Integer
        Get
            Return m_pos
        End Get

        Set(ByVal Value As Integer)
            m_pos = Value
        End Set
    End Property

    Public Property group() As String
        Get
            Return m_groupname
        End Get
        Set(ByVal value As String)
            m_groupname = value
        End Set
    End Property

    Public Property field() As String
        Get
            Return m_fieldname
        End Get
        Set(ByVal value As String)
            m_fieldname = value
        End Set
    End Property

    Public Property optiongroup() As Boolean
        Get
            Return m_optiongroup
        End Get
        Set(ByVal value As Boolean)
            m_optiongroup = value
        End Set
    End Property


    Public Property groupmanda() As Boolean
        Get
            Return m_groupmanda
        End Get
        Set(ByVal value As Boolean)
            m_groupmanda = value
        End Set
    End Property

    Public Property fieldmanda As Boolean
        Get
            Return m_fieldmanda
        End Get
        Set(ByVal value As Boolean)
            m_fieldmanda = value
        End Set
    End Property

    Public Property format() As String
        Get
            Return m_format
        End Get
        Set(ByVal Value As String)
            m_format = Value
        End Set
    End Property


End Class
