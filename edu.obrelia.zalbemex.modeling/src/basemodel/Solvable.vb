Namespace basemodel
''' <summary>
''' this interface is for the functions to be used as RHS in ordinary differencial equations
''' </summary>
''' <remarks></remarks>
Public Interface Solvable
    ''' <summary>
    ''' set up as a function of x, and parameter p
    ''' p(0) is the defult parameter, and inputParam(i) is the parameter array for function with inputName_i
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="p"></param>
    ''' <param name="inputName">the input name this function is associated with, except assuming output as x, associate the output name here</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function getFunctionValue(ByVal x As Double, ByVal p() As Double, ByVal inputName As String) As Double
End Interface
End Namespace
