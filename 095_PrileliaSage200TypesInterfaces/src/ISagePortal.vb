Imports System.Linq.Expressions
Imports Prilelia.Sage200.Server.Types.Interfaces

''' <summary>
''' Interface for making calls on Sage portal directly or asyncronusly
''' </summary>
Public Interface ISagePortal

    ''' <summary>
    ''' Call a method on the portal
    ''' </summary>
    ''' <param name="businessServerAPI">the class containing the method</param>
    ''' <param name="methodName">pass in a lambda expression to indicate the method to call</param>
    ''' <param name="parameters">for methods with parameters , pass them in here</param>
    ''' <returns>the result will be seperately returned via a events</returns>
    Function CallMethod(Of T As IBusinessServerAPI)(
    ByVal businessServerAPI As T, ByVal methodName As Expression(Of Func(Of T, [Delegate])), parameters() As Object) As Object
    ''' <summary>
    ''' Make an Async method call on the portal
    ''' </summary>
    ''' <typeparam name="T">the type of the business sever API to call. For Sage 200 this will usually be IBusinessServerAPI</typeparam>
    ''' <param name="businessServerAPI">the class containing the method to call. </param>
    ''' <param name="methodName">pass in a lambda expression to indicate the method to call. The method must be defined as Async in the Business Sever API object </param>
    ''' <param name="parameters">for methods with parameters , pass them in here</param>
    Function CallMethodAsync(Of T As IBusinessServerAPI)(
    ByVal businessServerAPI As T, ByVal methodName As Expression(Of Func(Of T, [Delegate])), parameters() As Object) As Object

End Interface
