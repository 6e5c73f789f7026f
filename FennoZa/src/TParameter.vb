''' <summary>
''' Holds a parameter's type tag, its position and a list of TFunction objects. GetFunction looks up
''' a function by type in that list. Clone gives the copy its own list filled with cloned functions,
''' while the other fields are copied as they are. ToString builds a label from the enum member name
''' and the one-based position.
''' </summary>
Public Class TParameter
    Private _ParameterType As TParameterFunction = TParameterFunction.Other
    Private _Functions As List(Of TFunction) = New List(Of TFunction)
    Private _ParameterIndex As Integer = 0
    Public IsExpanded As Boolean = False
    Private _DataChanged As Boolean = False

    Public Sub New()

    End Sub
    Public Sub New(ByVal vType As TParameterFunction)
        ParameterType = vType
    End Sub

    Public Property ParameterType() As TParameterFunction
        Get
            Return _ParameterType
        End Get
        Set(ByVal value As TParameterFunction)
            _ParameterType = value
        End Set
    End Property

    Public Property Functions() As List(Of TFunction)
        Get
            Return _Functions
        End Get
        Set(ByVal value As List(Of TFunction))
            _Functions = value
        End Set
    End Property

    Public Property ParameterIndex() As Integer
        Get
            Return _ParameterIndex
        End Get
        Set(ByVal value As Integer)
            _ParameterIndex = value
        End Set
    End Property

    Public Property DataChanged() As Boolean
        Get
            Return _DataChanged
        End Get
        Set(ByVal value As Boolean)
            _DataChanged = value
        End Set
    End Property


    ''' <summary>
    ''' Linear search that returns the first function of the given type, so any later duplicates are
    ''' never reached; it returns Nothing when the list is empty or has no match.
    ''' </summary>
    Public Function GetFunction(ByVal FType As TFunctionTypes) As TFunction
        For Each mFunc As TFunction In Functions
            If (mFunc.FunctionType = FType) Then
                Return mFunc
            End If
        Next
        Return Nothing
    End Function

    Public Function Clone() As Object
        Dim tmpParameter As TParameter

        tmpParameter = MemberwiseClone()
        ' MemberwiseClone leaves both objects sharing one list, so the copy gets a fresh list here
        ' to keep Add on it from changing the original.
        tmpParameter.Functions = New List(Of TFunction)
        For Each tmpFunction As TFunction In Functions
            tmpParameter.Functions.Add(tmpFunction.Clone)
        Next
        Return tmpParameter
    End Function

    Public Overrides Function ToString() As String
        Dim mText As String = ""

        ' Shifts the index to one-based and converts it implicitly to text, for example a
        ' ParameterIndex of 0 gives "1".
        mText = (ParameterIndex + 1)

        Return [Enum].GetName(GetType(TParameterFunction), ParameterType) & mText
    End Function

End Class
