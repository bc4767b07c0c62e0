Imports System.Text
Imports System.Web.Services.Protocols

''' <summary>
''' Abstract base for one publication request to the SIMO service. A subclass constructor sets
''' tipulCererii, tipulMesajului and tipCerere and supplies GetListOfParties;
''' SendPublicationRequestToBPI then builds the request from the database and the file, sends it,
''' and records the result.
''' </summary>
Public MustInherit Class CererePublicareBPI

    ''' <summary>
    ''' The proxy and the request are created once per instance, so a second send on the same object
    ''' starts from whatever the first send left in request, such as debtor fields.
    ''' </summary>
    Protected service As New SIMOCererePublicare.BizTalkServiceInstance()
    Protected request As New SIMOCererePublicare.CererePublicare
    Protected response As SIMOCererePublicare.Raspuns
    ''' <summary>
    ''' Read when the object is constructed; if the "ConnectionString" entry is missing,
    ''' ConnectionStrings returns Nothing and construction fails with a NullReferenceException.
    ''' </summary>
    Protected ConnectionString As String = Configuration.ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
    ''' <summary>
    ''' Shared by GetListOfParties and the judge and clerk query; each rebuilds it with New before
    ''' appending.
    ''' </summary>
    Protected sqlSelect As Text.StringBuilder
    Protected id_institutie As Int32
    Protected id_departament As Int32
    Protected cale_fisier As String
    Protected id_dosar As Int64
    Protected numar_national As String
    Protected id_sedinta As Int64
    ''' <summary>
    ''' These three are set by the subclass constructor after this base constructor has run, and
    ''' they are read only at send time.
    ''' </summary>
    Protected tipulCererii As String
    Protected tipulMesajului As String
    Protected tipCerere As ECRIS.Court.Entities.BPITipCerere


    Public Sub New(ByVal id_institutie As Int32, ByVal id_departament As Int32, ByVal cale_fisier As String, ByVal id_dosar As Int64, _
                   ByVal id_sedinta As Int64, ByVal numar_national As String)

        Me.id_institutie = id_institutie
        Me.id_departament = id_departament
        Me.cale_fisier = cale_fisier
        Me.id_dosar = id_dosar
        Me.id_sedinta = id_sedinta
        Me.numar_national = numar_national

        ' Every SIMO call from this object is bounded by the shared
        ' IxridexController.DefaultTimeout.
        service.Timeout = ECRIS.Court.BusinessLogic.IxridexController.DefaultTimeout

    End Sub

    ''' <summary>
    ''' Returns True only when the reply carries Admis; only then is the request stored through
    ''' AdaugaCerere. On a rejection, mesaj receives the error code and details; on success it is
    ''' left untouched. Database, file and service exceptions are not caught here, so they reach the
    ''' caller.
    ''' </summary>
    Public Function SendPublicationRequestToBPI(ByRef mesaj As String) As Boolean
        ' The same Guid is sent as IDTranzactie and passed to AdaugaCerere, so the stored record
        ' carries the id the service received.
        Dim id_tranzactie As Guid = Guid.NewGuid
        Dim content As Byte()
        Me.request.DataTransmitere = DateTime.Now
        Me.request.IDTranzactie = id_tranzactie.ToString
        Me.request.IDTranzactieCorelata = Guid.Empty.ToString

        Me.request.TipulCererii = Me.tipulCererii
        Me.request.TipulMesajului = Me.tipulMesajului
        Me.request.NumarDosar = numar_national
        Dim instanta As String = Nothing
        Dim departament As String = Nothing
        Dim sectie As String = Nothing
        ' Fills instanta, departament and sectie through ByRef arguments; departament is not used
        ' afterwards.
        IxridexUtilities.GetDateInstantaDepartament(id_institutie, id_departament, instanta, departament, sectie)
        Me.request.Instanta = instanta
        Me.request.Sectie = sectie
        Dim participants As System.Collections.Generic.List(Of SIMOCererePublicare.CererePublicareParticipant) = New System.Collections.Generic.List(Of SIMOCererePublicare.CererePublicareParticipant)
        ' Every row becomes a participant, in row order. Only rows whose tipparteindosar equals
        ' "Debitor" exactly also fill the debtor fields, so with two debtor rows the second
        ' overwrites the first, and with none they stay unset.
        Dim ds As DataSet = GetListOfParties()

        For Each CurrentRow As DataRow In ds.Tables(0).Rows()
            Dim participant As New SIMOCererePublicare.CererePublicareParticipant
            participant.NumeParticipant = Utilities.GetValueAsString(CurrentRow("nume"))
            participant.CalitateParticipant = Utilities.GetValueAsString(CurrentRow("tipparteindosar"))
            participants.Add(participant)

            If participant.CalitateParticipant = "Debitor" Then
                'completam datele pentru partea debitoare
                request.Debitor = Utilities.GetValueAsString(CurrentRow("nume"))
                request.Judet = Utilities.GetValueAsString(CurrentRow("judet"))
                request.Localitate = Utilities.GetValueAsString(CurrentRow("localitate"))
                request.Strada = Utilities.GetValueAsString(CurrentRow("strada"))
                request.Numar = Utilities.GetValueAsString(CurrentRow("numar"))
                request.Bloc = Utilities.GetValueAsString(CurrentRow("bloc"))
                request.Scara = Utilities.GetValueAsString(CurrentRow("scara"))
                request.Etaj = Utilities.GetValueAsString(CurrentRow("etaj"))
                request.Apartament = Utilities.GetValueAsString(CurrentRow("apartament"))
                request.CodPostal = Utilities.GetValueAsString(CurrentRow("cod_postal"))
                ' The contact and identification fields are reset for each debtor row, so an
                ' identifier from an earlier debtor row does not carry over when the next row's
                ' type matches no case.
                request.Telefon = String.Empty
                request.Email = String.Empty
                request.Fax = String.Empty
                request.Siruta = String.Empty
                request.CUI_CNP = String.Empty
                request.J = String.Empty

                Dim id_tip_nr_ident_parte As Integer = Utilities.GetValueAsInt(CurrentRow("id_tipnumaridentificare"))
                Dim num_ident_parte As String = Utilities.GetValueAsString(CurrentRow("numar_identificare"))

                ' Type ids 1 and 4 go to CUI_CNP and 2 goes to J. Any other id, including 3,
                ' leaves both empty from the reset above.
                Select Case id_tip_nr_ident_parte
                    Case 1
                        request.CUI_CNP = num_ident_parte
                    Case 2
                        request.J = num_ident_parte
                    Case 3

                    Case 4
                        request.CUI_CNP = num_ident_parte
                End Select
            End If


        Next

        request.Participanti = participants.ToArray

        'luam numele judecatorului si grefierului
        sqlSelect = New StringBuilder
        sqlSelect.Append("SELECT s.nume, s.prenume, s.id_functie ")
        sqlSelect.Append("FROM v_Sedinta_Dosar_Componenta_Informatii_Complete s ")
        sqlSelect.Append("WHERE s.id_dosar=@id_dosar AND s.id_sedinta =@id_sedinta")

        Dim myParams(2) As SqlClient.SqlParameter
        myParams(1) = New SqlClient.SqlParameter
        With myParams(1)
            .ParameterName = "@id_dosar"
            .SqlDbType = SqlDbType.BigInt
            .Value = id_dosar
        End With

        myParams(2) = New SqlClient.SqlParameter
        With myParams(2)
            .ParameterName = "@id_sedinta"
            .SqlDbType = SqlDbType.BigInt
            .Value = id_sedinta
        End With

        ds = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlSelect.ToString, myParams)

        ' Only id_functie 1 and 2 are used and other rows are skipped. When several rows share a
        ' function, the last row's names win.
        For Each CurrentRow As DataRow In ds.Tables(0).Rows()
            Dim id_functie As Integer = Utilities.GetValueAsString(CurrentRow("id_functie"))
            Select Case id_functie

                Case 1
                    'a fost gasit un grefier
                    request.NumeGrefier = Utilities.GetValueAsString(CurrentRow("nume"))
                    request.PrenumeGrefier = Utilities.GetValueAsString(CurrentRow("prenume"))
                Case 2
                    'a fost gasit un judecator
                    request.NumeJudecator = Utilities.GetValueAsString(CurrentRow("nume"))
                    request.PrenumeJudecator = Utilities.GetValueAsString(CurrentRow("prenume"))
            End Select

        Next
        'nu trimisem dosare subsecvente (desi nu specificasem 0 ca valoare)
        request.DosareSubsecvente = Nothing
        ' The whole file is loaded into memory and used twice: as Base64 inside the request and as
        ' raw bytes stored by AdaugaCerere. A missing file throws here, before anything is sent.
        content = System.IO.File.ReadAllBytes(cale_fisier)

        ' ReDim with upper bound 1 gives a two-slot array; only slot 1 is filled below.
        ReDim request.ListaFisiere(1)

        request.ListaFisiere(1) = New SIMOCererePublicare.CererePublicareFisier
        ' Only the file name is sent, without its directory.
        request.ListaFisiere(1).DenumireFisier = New System.IO.FileInfo(cale_fisier).Name

        request.ListaFisiere(1).ContinutFisier = Convert.ToBase64String(content)


        ' A synchronous SOAP call; a timeout or fault surfaces as an exception, not as a False
        ' return.
        response = service.CererePublicareOperation(request)
        If response.Admis Is Nothing Then
            If response.Respins IsNot Nothing Then
                mesaj = String.Format("Cod eroare {0} ({1})", response.Respins.CodEroare, response.Respins.DetaliiEroare)
            Else
                mesaj = String.Format("(fara cod de eroare)")
            End If
            Return False
        Else
            ' The accepted request is stored as Draft, together with its transmission time and the
            ' raw file bytes.
            ECRIS.Court.BusinessLogic.IxridexController.AdaugaCerere(id_dosar, id_tranzactie, ECRIS.Court.Entities.BPIStatusCerere.Draft, tipCerere, _
                                                                  request.DataTransmitere, content)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Must return a DataSet whose first table has the columns read in the send loop: nume,
    ''' tipparteindosar, judet, the address columns, numar_identificare and id_tipnumaridentificare.
    ''' </summary>
    Protected MustOverride Function GetListOfParties() As DataSet

End Class

' daca e citatie
Public Class CererePublicareBPICitatie : Inherits CererePublicareBPI

    ''' <summary>
    ''' Selects the parties of one citation within the file; it is used only by this subclass's
    ''' query.
    ''' </summary>
    Private id_citativ As Int64

    Public Sub New(ByVal id_institutie As Int32, ByVal id_departament As Int32, ByVal cale_fisier As String, ByVal id_dosar As Int64, _
                   ByVal id_citativ As Int64, ByVal id_sedinta As Int64, ByVal numar_national As String)
        MyBase.New(id_institutie, id_departament, cale_fisier, id_dosar, id_sedinta, numar_national)
        Me.id_citativ = id_citativ
        tipulCererii = "Citatie"
        tipulMesajului = "Citatie"
        tipCerere = ECRIS.Court.Entities.BPITipCerere.Citatie
    End Sub

    ''' <summary>
    ''' The LEFT JOINs keep parties that have no address or no v_Parte match; those columns come
    ''' back null instead of the row being dropped.
    ''' </summary>
    Protected Overrides Function GetListOfParties() As System.Data.DataSet
        sqlSelect = New StringBuilder
        sqlSelect.Append("SELECT v.nume, v.tipparteindosar, v.judet, p.numar_identificare, p.id_tipnumaridentificare, ")
        sqlSelect.Append("a.localitate, a.strada, a.numar, a.bloc, a.scara, a.etaj, a.apartament, a.cod_postal ")
        sqlSelect.Append("FROM v_Citativ_Citatie_Parte v ")
        sqlSelect.Append("LEFT JOIN v_Adresa_Adresa_Detalii a ON v.id_adresa = a.id_adresa ")
        sqlSelect.Append("LEFT JOIN v_Parte p ON v.id_parte = p.id_parte ")
        sqlSelect.Append("WHERE v.id_dosar=@id_dosar AND v.id_citativ =@id_citativ")

        Dim myParams(2) As SqlClient.SqlParameter
        myParams(1) = New SqlClient.SqlParameter
        With myParams(1)
            .ParameterName = "@id_dosar"
            .SqlDbType = SqlDbType.BigInt
            .Value = id_dosar
        End With

        myParams(2) = New SqlClient.SqlParameter
        With myParams(2)
            .ParameterName = "@id_citativ"
            .SqlDbType = SqlDbType.BigInt
            .Value = id_citativ
        End With

        Dim ds As DataSet
        ds = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlSelect.ToString, myParams)
        Return ds

    End Function
End Class

''' <summary>
''' A communication request; its parties are chosen by the session (id_sedinta) rather than by a
''' citation.
''' </summary>
Public Class CererePublicareBPIComunicare : Inherits CererePublicareBPI

    Public Sub New(ByVal id_institutie As Int32, ByVal id_departament As Int32, ByVal cale_fisier As String, ByVal id_dosar As Int64, _
                   ByVal id_sedinta As Int64, ByVal numar_national As String)
        MyBase.New(id_institutie, id_departament, cale_fisier, id_dosar, id_sedinta, numar_national)
        tipulCererii = "Comunicare"
        tipulMesajului = "Comunicare"
        tipCerere = ECRIS.Court.Entities.BPITipCerere.Comunicare
    End Sub

    ''' <summary>
    ''' Returns the same column set as the citation query, so the base class loop works unchanged.
    ''' </summary>
    Protected Overrides Function GetListOfParties() As System.Data.DataSet
        sqlSelect = New StringBuilder
        sqlSelect.Append("SELECT v.nume, v.tipparteindosar, v.judet, p.numar_identificare, p.id_tipnumaridentificare, ")
        sqlSelect.Append("a.localitate, a.strada, a.numar, a.bloc, a.scara, a.etaj, a.apartament, a.cod_postal ")
        sqlSelect.Append("FROM v_Comunicare_Parte_Participant v ")
        sqlSelect.Append("LEFT JOIN v_Adresa_Adresa_Detalii a ON v.id_adresa = a.id_adresa ")
        sqlSelect.Append("LEFT JOIN v_Parte p ON v.id_parte = p.id_parte ")
        sqlSelect.Append("WHERE v.id_dosar=@id_dosar AND v.id_sedinta =@id_sedinta")

        Dim myParams(2) As SqlClient.SqlParameter
        myParams(1) = New SqlClient.SqlParameter
        With myParams(1)
            .ParameterName = "@id_dosar"
            .SqlDbType = SqlDbType.BigInt
            .Value = id_dosar
        End With

        myParams(2) = New SqlClient.SqlParameter
        With myParams(2)
            .ParameterName = "@id_sedinta"
            .SqlDbType = SqlDbType.BigInt
            .Value = id_sedinta
        End With

        Dim ds As DataSet
        ds = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlSelect.ToString, myParams)
        Return ds

    End Function


End Class
