' Implements IService1; DoWork's body is empty, so calls return at once.
Imports System.ServiceModel


Public Class Service1
    Implements IService1

    Public Sub DoWork() Implements IService1.DoWork

    End Sub
End Class
