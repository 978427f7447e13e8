' Relays notifications between forms: a caller invokes one of the public functions, and it raises
' the matching event to every handler attached to this instance, synchronously and in subscription
' order. Most functions then raise Update_Uebersicht as a second event, so one listener on that
' event hears of each close, delete or selection without subscribing to each specific event.
' Keine_Leistung_Selektiert, Edit_Tooltip, ReleaseLobuchClosed and ApplikationVersionClosed raise
' only their own event. The class holds no state, so raisers and listeners must share the same
' instance for events to arrive.
Option Explicit On
Option Strict On
Public Class MyGenericEventHandler
#Region "EVENTS"
    ''' <summary>
    ''' Handlers receive the two numbers exactly as they were passed to Vertragselement_Closed.
    ''' </summary>
    Public Event FormularVertragelement_Closed(ByVal Vertragspartnernr As Integer, ByVal Vertragselementnr As Integer)
    Public Event FormularVertragspartner_Closed(ByVal Vertragspartnernr As Integer)
    Public Event FormularPendenz_Closed()
    Public Event Pendenz_Deleted()
    Public Event FormularKuendigungsfrist_Closed()
    Public Event Kuendigungsfrist_Deleted()
    Public Event FormularKontakte_Closed()
    Public Event Kontakt_Deleted()
    Public Event FormularDokument_Closed()
    Public Event Dokument_Deleted()
    Public Event FormularServices_Closed()
    Public Event Service_Deleted()
    Public Event FormularEreignis_Closed()
    Public Event Ereignis_Deleted()
    Public Event FormularAktivitaet_Cloesd()
    Public Event Aktivitaet_Deleted()
    Public Event FormularReferenzvertrag_Closed()
    Public Event Referenzvertrag_Deleted()
    ''' <summary>
    ''' Raised last by most functions below, so its handlers always run after the handlers of the
    ''' specific event that preceded it.
    ''' </summary>
    Public Event Update_Uebersicht()
    ''' <summary>
    ''' Passes both numbers from Leistung_Selektiert unchanged, for example 12 and 7 arrive at
    ''' handlers as 12 and 7.
    ''' </summary>
    Public Event LeistungSelektiert(ByVal Vertragsleistungsnr As Integer, ByVal Servicekatalognr As Integer)
    Public Event KeineLeistungSelektiert(ByVal Vertragsleistungsnr As Integer)
    Public Event FormularVertragsapplikation_Closed()
    Public Event Vertragsapplikation_Deleted()
    ''' <summary>
    ''' Only Edit_Tooltip raises this, and the form and control names are handed on as given,
    ''' including Nothing or empty strings.
    ''' </summary>
    Public Event Set_ToolTip(ByVal formname As String, ByVal ctlname As String)
    Public Event FormularReleaseLogbuchClosed()
    Public Event FormularApplikationVersionClosed()
#End Region
#Region "PUBLIC FUNCTIONS"
    ''' <summary>
    ''' Declared As Object but never assigned a result, so every function here returns Nothing and
    ''' callers gain nothing from the return value.
    ''' </summary>
    Public Function Vertragselement_Closed(ByVal Vertragspartnernr As Integer, ByVal Vertragselementnr As Integer) As Object
        ' If no handler is attached, RaiseEvent does nothing and execution continues to the
        ' overview event.
        RaiseEvent FormularVertragelement_Closed(Vertragspartnernr, Vertragselementnr)
   
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    ''' <summary>
    ''' Only the partner number is forwarded, unlike the element variant above.
    ''' </summary>
    Public Function Vertragspartner_Closed(ByVal Vertragspartnernr As Integer) As Object
        RaiseEvent FormularVertragspartner_Closed(Vertragspartnernr)
       
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    ''' <summary>
    ''' Every close and delete pair from here down follows the same two-step order: specific event
    ''' first, then Update_Uebersicht.
    ''' </summary>
    Public Function Pendenz_Closed() As Object
        RaiseEvent FormularPendenz_Closed()
        
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Pendenz_Geloescht() As Object
        RaiseEvent Pendenz_Deleted()
       
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Kuendigungsfrist_Closed() As Object
        RaiseEvent FormularKuendigungsfrist_Closed()
        
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Kuendigungsfrist_Geloescht() As Object
        RaiseEvent Kuendigungsfrist_Deleted()
       
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Kontakte_Closed() As Object
        RaiseEvent FormularKontakte_Closed()
        
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Kontakte_Geloescht() As Object
        RaiseEvent Kontakt_Deleted()
        
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Dokumente_Closed() As Object
        RaiseEvent FormularDokument_Closed()
       
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Dokumente_Geloscht() As Object
        RaiseEvent Dokument_Deleted()
        
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Services_Closed() As Object
        RaiseEvent FormularServices_Closed()
       
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Service_Geloescht() As Object
        RaiseEvent Service_Deleted()
       
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Ereignis_Closed() As Object
        RaiseEvent FormularEreignis_Closed()
       
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Ereignis_Geloescht() As Object
        RaiseEvent Ereignis_Deleted()
      
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Aktivitaet_Closed() As Object
        RaiseEvent FormularAktivitaet_Cloesd()
       
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Aktivitaet_Geloescht() As Object
        RaiseEvent Aktivitaet_Deleted()
      
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Refernzvertrag_Closed() As Object
        RaiseEvent FormularReferenzvertrag_Closed()
    
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Refernzvertrag_Geloescht() As Object
        RaiseEvent Referenzvertrag_Deleted()
   
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    ''' <summary>
    ''' Selecting a service also triggers an overview refresh, so Update_Uebersicht listeners run
    ''' once per selection.
    ''' </summary>
    Public Function Leistung_Selektiert(ByVal Vertragsleistungsnr As Integer, ByVal Servicekatalognr As Integer) As Object
        RaiseEvent LeistungSelektiert(Vertragsleistungsnr, Servicekatalognr)
      
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    ''' <summary>
    ''' Unlike Leistung_Selektiert, this raises no Update_Uebersicht, so overview listeners are not
    ''' told when a selection is cleared.
    ''' </summary>
    Public Function Keine_Leistung_Selektiert(ByVal Vertragsleistungsnr As Integer) As Object
        RaiseEvent KeineLeistungSelektiert(Vertragsleistungsnr)
    End Function
    Public Function Vertragsapplikation_Closed() As Object
        RaiseEvent FormularVertragsapplikation_Closed()
      
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    Public Function Vertragsapplikation_Geloescht() As Object
        RaiseEvent Vertragsapplikation_Deleted()
     
        'WEITERE EVENTS
        RaiseEvent Update_Uebersicht()
    End Function
    ''' <summary>
    ''' Raises only Set_ToolTip, with no overview event, because a tooltip edit is not treated as a
    ''' data change here.
    ''' </summary>
    Public Function Edit_Tooltip(ByVal formname As String, ByVal ctlname As String) As Object
        RaiseEvent Set_ToolTip(formname, ctlname)
    End Function
    ''' <summary>
    ''' Only listeners of FormularReleaseLogbuchClosed hear of this close, since Update_Uebersicht
    ''' is not raised.
    ''' </summary>
    Public Function ReleaseLobuchClosed() As Object
        RaiseEvent FormularReleaseLogbuchClosed()
    End Function
    ''' <summary>
    ''' As with the release log function, this close reaches only its own event's handlers and skips
    ''' the overview notification.
    ''' </summary>
    Public Function ApplikationVersionClosed() As Object
        RaiseEvent FormularApplikationVersionClosed()
    End Function
#End Region
End Class
