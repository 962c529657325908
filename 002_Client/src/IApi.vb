' Core.Invoke uses this contract. A success code goes to DealSuccess, any other StateCode value
' goes to DealFail, and other codes go to Deal.
Imports Sy.Data

Public Interface IApi
    ReadOnly Property Action As String
    Function Deal(ByVal Result As Integer, ByVal Data As String, ByVal Log As LogSub) As TryResult

    Function DealSuccess(ByVal Result As Integer, ByVal Data As String, ByVal Log As LogSub) As TryResult

    Function DealFail(ByVal Result As StateCode, ByVal Data As String, ByVal Log As LogSub) As TryResult
End Interface
