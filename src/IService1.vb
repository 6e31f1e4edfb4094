' WCF contract whose single operation, DoWork, is request-reply and returns nothing.
Imports System.ServiceModel


<ServiceContract()>
Public Interface IService1

    <OperationContract()>
    Sub DoWork()
End Interface
