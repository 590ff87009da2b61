Imports IntraSell_Net_Base

''' <summary>
''' Both methods return "OK" on success and the error text otherwise; instanzNr defaults to empty.
''' </summary>
Public Interface ISystemHandler


    ''' <summary>
    '''  sendet eine Bestellnr
    ''' Rückmeldung "OK" oder Fehlermeldung
    ''' </summary>
    Function SendOrderInfo(ByVal orderID As String, ByVal info As String, Optional ByVal instanzNr As String = "") As String


    ''' <summary>
    '''  sendet eine Bestellnr
    ''' Rückmeldung "OK" oder Fehlermeldung
    ''' </summary>
    Function SendOrderStatus(ByVal orderID As String, ByVal status As String, Optional ByVal instanzNr As String = "", Optional vorgangInBearbeitung As VorgangInBearbeitung = Nothing) As String


End Interface
