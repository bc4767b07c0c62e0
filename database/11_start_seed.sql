-- Seed of a new installation: the court, two departments, the functions, an administrator
-- (admin / admin) and a clerk with fewer rights (grefier / grefier), the interfaces (pages) of
-- the permission model, the two permission groups, and the nomenclatures the start reads.
USE ecris_cdms_2007
GO

INSERT INTO Institutie (id, nume, localitate, judet, codECLI, ECRIS_appserver, curenta)
VALUES (2, N'Tribunalul Exemplu', N'Bucureşti', N'Bucureşti', 'TBEX', '127.0.0.1', 1)
GO
INSERT INTO Departament (nume, este_registratura, adresa, localitate, cod_postal, CodeOfDataOperator) VALUES
(N'Secţia I civilă', 1, N'Str. Exemplu nr. 1', N'Bucureşti', '010001', '1234'),
(N'Secţia penală', 0, NULL, NULL, NULL, NULL)
GO
INSERT INTO L_Functie (id_functie, nume, in_complet) VALUES
(1, N'Administrator', 0), (2, N'Judecător', 1), (3, N'Grefier', 0)
GO
INSERT INTO N_TipCategorieCaz (id, nume) VALUES (1, N'Penal'), (2, N'Civil')
GO
INSERT INTO N_TipStadiuProcesual (id, nume) VALUES (1, N'Fond'), (2, N'Apel'), (3, N'Recurs'), (4, N'Recurs în casaţie')
GO
INSERT INTO N_TipDocument (id, nume, incoming, outgoing, se_editeaza, inchide_dosar) VALUES
(1, N'Hotărâre', 0, 1, 1, 1), (2, N'Încheiere', 0, 1, 1, 0), (3, N'Cerere de chemare în judecată', 1, 0, 0, 0)
GO
INSERT INTO Personal (nume, prenume, id_departament, utilizator, parola, id_functie, activ) VALUES
(N'Administrator', N'Sistem', 1, 'admin', 'admin', 1, 1),
(N'Ionescu', N'Maria', 1, 'grefier', 'grefier', 3, 1)
GO

-- Pages at the top of the menus are reloadable (they open in any department); pages of one
-- dossier are dossier related. A page name that is part of another's (alerts.aspx) comes first,
-- since the permission check takes the first interface whose files contain the page name.
-- The users' log (log_users.aspx) reads the log of interfaces 66 (personal.aspx) and 102
-- (grup_permisiuni.aspx, a change of rights).
INSERT INTO local_interfaces (nume, fisiere_asoc, admin, reloadable, DossierRelated) VALUES
(N'Pagina principală', '|main.aspx|', 0, 1, 0),
(N'Alerte', '|Alerts.aspx|', 0, 1, 0),
(N'Alerte comunicări', '|Comunicari_Alerts.aspx|', 0, 1, 0),
(N'Căutare dosare', '|Dosar_cautare.aspx|', 0, 1, 0),
(N'Creare dosar', '|dosar_creare.aspx|', 0, 1, 0),
(N'Creare dosar cameră preliminară', '|dosar_camerapreliminara_creare.aspx|', 0, 1, 0),
(N'Repartizare dosare', '|repartizare_dosare.aspx|', 0, 1, 0),
(N'Modificare repartizare dosare', '|modificare_repartizare_dosare.aspx|modificare_repartizare_dosare_new.aspx|', 0, 1, 0),
(N'Istoric repartizare dosare', '|istoric_repartizare_dosare.aspx|', 0, 1, 0),
(N'Istoric repartizare fără prim', '|istoric_repartizare_faraprim.aspx|', 0, 1, 0),
(N'Istoric repartizare fără prim pe complete', '|istoric_repartizare_faraprim_complet.aspx|', 0, 1, 0),
(N'Istoric repartizare fără prim pe secţii', '|IstoricRepartizareFaraPrimSectii.aspx|', 0, 1, 0),
(N'Repartizare pe complet', '|repartizare_dosar_complet.aspx|', 0, 1, 0),
(N'Repartizare dosare între secţii', '|dosar_repartizare_departament.aspx|', 0, 1, 0),
(N'Situaţia repartizării zilnice', '|situatie_repartizare_zilnica_show.aspx|situatie_repartizare_zilnica.aspx|', 0, 1, 0),
(N'Complete', '|complete2.aspx|complete.aspx|', 0, 1, 0),
(N'Resetare dată complet', '|reset_data_complet.aspx|', 0, 1, 0),
(N'Lista şedinţei', '|sedinta_lista_print2.aspx|sedinta_lista.aspx|', 0, 1, 0),
(N'Soluţii de la alte instanţe', '|solutionsfromothercourts.aspx|', 0, 1, 0),
(N'Perioade de redactare pe materii', '|AssignEditingPeriodsToMatters.aspx|', 0, 1, 0),
(N'Import părţi', '|bulkparte.aspx|', 0, 1, 0),
(N'Mişcări între secţii', '|departament_movements.aspx|', 0, 1, 0),
(N'Căutare IXRIDEX', '|CautaIXRIDEX.aspx|', 0, 1, 0),
(N'Trimitere e-mail', '|SendMail.aspx|', 0, 1, 0),
(N'Export', '|export.aspx|Report_Export.aspx|', 0, 1, 0),
(N'Statistici', '|Link_to_ECRIS_Courts_Statistics.aspx|', 0, 1, 0),
(N'Executări penale', '|Executions_CreateSearch.aspx|CreateSearch.aspx|', 0, 1, 0),
(N'Executări - alerte', '|Executions_Alerts.aspx|', 0, 1, 0),
(N'Executări - acţiuni primite', '|Executions_Actions.aspx|Incoming_Actions.aspx|', 0, 1, 0),
(N'Executări - comasare', '|Executions_Penal_Merging.aspx|', 0, 1, 0),
(N'Executări - test', '|Default.aspx|', 0, 1, 0),
(N'Interacţiune probaţiune', '|InteractionProbation.aspx|', 0, 1, 0),
(N'Interacţiune externă', '|interactionexternal.aspx|', 0, 1, 0),
(N'Fişa procurorului', '|ProsecutorFisa.aspx|', 0, 1, 0),
(N'Raport de evaluare', '|getevaluationreport.aspx|', 0, 1, 0),
(N'Rapoarte', '|rap_show.aspx|RAP_edit.aspx|', 0, 1, 0),
(N'Registrul mandatelor', '|rap_registru_warrants.aspx|', 0, 1, 0),
(N'Registrul de redactare', '|rap_registru_redactare.aspx|', 0, 1, 0),
(N'Registrul informativ', '|rap_registru_informativ.aspx|', 0, 1, 0),
(N'Registrul intern', '|rap_registru_intern.aspx|', 0, 1, 0),
(N'Registrul termenelor', '|rap_registru_termene.aspx|', 0, 1, 0),
(N'Registrul amânărilor', '|Rap_Amanare_registry.aspx|', 0, 1, 0),
(N'Condica şedinţelor', '|rappar05_condicasedintelor.aspx|', 0, 1, 0),
(N'Mandate de arestare preventivă', '|RapPar07_MandatelorDeArestarePreventiva.aspx|', 0, 1, 0),
(N'Raport REPEHP', '|RapPar13_REPEHP.aspx|', 0, 1, 0),
(N'Valori şi obiecte ale infracţiunilor', '|RapPar17_ValuesAndOffenceObjects.aspx|', 0, 1, 0),
(N'Practica controlului judiciar', '|RapPar22_JudicialControlPractice.aspx|', 0, 1, 0),
(N'Executarea încheierilor penale', '|Rap_ExecutareIncheierilorPenalePronuntate.aspx|', 0, 1, 0),
(N'Raport executări civile', '|rap_executari_civile.aspx|', 0, 1, 0),
(N'Raport executări penale', '|rap_executari_penale_view.aspx|', 0, 1, 0),
(N'Raport pe instituţii', '|rap_institutie.aspx|', 0, 1, 0),
(N'Opis alfabetic', '|rap_opis_alfabetic.aspx|', 0, 1, 0),
(N'Raport taxe', '|raport_taxe.aspx|', 0, 1, 0),
(N'Dovezi de comunicare', '|rap_dovezi_comunicari.aspx|', 0, 1, 0),
(N'Documentele dosarelor', '|rap_DossierDocuments.aspx|', 0, 1, 0),
(N'Circuitul dosarelor', '|rap_circuit.aspx|', 0, 1, 0),
(N'Dosare uitate', '|RaportDosareUitate.aspx|', 0, 1, 0),
(N'Duplicate', '|rap_duplicate.aspx|', 0, 1, 0),
(N'Dosar - componenţă', '|dosar_componente.aspx|', 0, 0, 1),
(N'Dosar - informaţii generale', '|dosar_info_generale.aspx|', 0, 0, 1),
(N'Dosar - vizibilitate', '|dosar_info_generale_visibilitycheckbox.aspx|', 0, 0, 1),
(N'Dosar - părţi', '|pop_dosar_parti.aspx|', 0, 0, 1),
(N'Dosar - statistica părţii', '|dosar_parte_statistica.aspx|DosarParteStatistica.aspx|StatisticalParte.aspx|', 0, 0, 1),
(N'Dosar - şedinţe', '|dosar_sedinta.aspx|', 0, 0, 1),
(N'Dosar - rezultatul şedinţei', '|dosar_sedinta_rezultat.aspx|', 0, 0, 1),
(N'Administrare - personal', '|personal.aspx|', 1, 0, 0),
(N'Dosar - editare document', '|DocumentEditView.aspx|', 0, 0, 1),
(N'Dosar - ataşamente', '|attachments.aspx|', 0, 0, 1),
(N'Dosar - comunicări prealabile', '|dosar_comunicarep_creare.aspx|comunicarep_tiparire.aspx|', 0, 0, 1),
(N'Dosar - citativ', '|dosar_citativ_tiparire2.aspx|', 0, 0, 1),
(N'Dosar - cameră preliminară', '|CameraPreliminaraTiparire.aspx|', 0, 0, 1),
(N'Dosar - responsabil', '|dosar_asociere_responsabil.aspx|', 0, 0, 1),
(N'Dosar - dosare asociate', '|associateddossier.aspx|', 0, 0, 1),
(N'Dosar - relaţii', '|dosar_relatie.aspx|', 0, 0, 1),
(N'Dosar - mişcări', '|dosar_movements.aspx|', 0, 0, 1),
(N'Dosar - versiuni', '|dosar_versions.aspx|', 0, 0, 1),
(N'Nomenclator obiecte dosar', '|obiect.aspx|', 0, 1, 0),
(N'Dosar - transfer', '|dosar_transfer.aspx|', 0, 0, 1),
(N'Dosar - taxe', '|dosar_taxe_edit.aspx|', 0, 0, 1),
(N'Dosar - istoric e-mail', '|dosar_istoric_mail.aspx|', 0, 0, 1),
(N'Dosar - date statistice executări', '|dosar_statistical_executions.aspx|', 0, 0, 1),
(N'Dosar - comunicare IXRIDEX', '|IxridexComunicare.aspx|', 0, 0, 1),
(N'Dosar - citaţie IXRIDEX', '|IxridexCitatie.aspx|', 0, 0, 1),
(N'Executare - detalii', '|Executions_Details.aspx|', 0, 0, 1),
(N'Executare - detalii NCPP', '|Executions_Details_ncpp.aspx|ncpp.aspx|', 0, 0, 1),
(N'Executare - obiecte anterioare', '|Executions_PreviousObjects.aspx|', 0, 0, 1),
(N'Executare - obiecte anterioare necomasate', '|Executions_PreviousObjectsUnmerged.aspx|', 0, 0, 1),
(N'Executare - şablon', '|execution_template.aspx|', 0, 0, 1),
(N'Dosar - documente', '|dosar_documente.aspx|', 0, 0, 1),
(N'Administrare - departamente', '|departamente.aspx|', 1, 0, 0),
(N'Administrare - funcţii', '|functie.aspx|', 1, 0, 0),
(N'Administrare - ştergeri de obiecte secundare', '|logofsecondaryobjectdeletions.aspx|', 1, 0, 0),
(N'Administrare - săli', '|sala.aspx|', 1, 0, 0),
(N'Administrare - circuit intern', '|circuit_intern.aspx|', 1, 0, 0),
(N'Administrare - termene de distribuire', '|termen_distribuire.aspx|', 1, 0, 0),
(N'Administrare - zile excluse de la repartizare', '|excludeddistributiondays.aspx|', 1, 0, 0),
(N'Administrare - tipuri de documente', '|tipdocument_local.aspx|', 1, 0, 0),
(N'Administrare - redactori', '|redactorAdmin.aspx|', 1, 0, 0),
(N'Administrare - căi fişiere', '|AdminCaleFisiere.aspx|', 1, 0, 0),
(N'Administrare - setări avansate', '|setari_avansate_aplicatie.aspx|', 1, 0, 0),
(N'Administrare - instituţii la executări civile', '|AdminInstitutesChangeAtCivilExecutions.aspx|', 1, 0, 0),
(N'Administrare - grupuri de permisiuni', '|grup_permisiuni.aspx|', 1, 0, 0),
(N'Administrare - jurnal operaţii', '|log.aspx|', 1, 0, 0),
(N'Administrare - jurnal utilizatori', '|log_users.aspx|', 1, 0, 0),
(N'Administrare - erori', '|errors.aspx|', 1, 0, 0),
(N'Administrare - copie de siguranţă', '|Backup.aspx|', 1, 0, 0),
(N'Administrare - rapoarte', '|rap_show.aspx|rap_parametrii.aspx|rap_creare_6.aspx|', 1, 0, 0),
(N'Administrare - infochiosc setări', '|Settings.aspx|', 1, 0, 0),
(N'Administrare - infochiosc competenţe', '|Competences.aspx|', 1, 0, 0)
GO

INSERT INTO local_groups (nume_grup, descriere) VALUES
(N'Administratori', N'Toate drepturile pe toate interfeţele'),
(N'Grefieri', N'Consultare şi lucru pe dosare')
GO
INSERT INTO local_groups_interfaces (id_grup, id_interface, permisiuni)
SELECT g.id, i.id, 'CAMST' FROM local_groups g, local_interfaces i WHERE g.nume_grup = N'Administratori' AND i.admin = 0
GO
INSERT INTO local_groups_interfaces (id_grup, id_interface, permisiuni)
SELECT g.id, i.id, CASE WHEN i.DossierRelated = 1 THEN 'CAMT' ELSE 'C' END
FROM local_groups g, local_interfaces i
WHERE g.nume_grup = N'Grefieri' AND i.admin = 0
  AND (i.DossierRelated = 1 OR i.fisiere_asoc IN ('|main.aspx|', '|Alerts.aspx|', '|Dosar_cautare.aspx|'))
GO

-- The administrator works in both departments, the clerk in the first; both through groups
-- (model 0). The clerk's rights on dossiers are limited to civil ones.
INSERT INTO local_personal_cfg (id_personal, id_departament, model)
SELECT p.id_personal, d.id_departament, 0 FROM Personal p, Departament d
WHERE p.utilizator = 'admin' OR (p.utilizator = 'grefier' AND d.id_departament = p.id_departament)
GO
INSERT INTO local_personal_groups (id_personal_cfg, id_grup)
SELECT c.id, g.id FROM local_personal_cfg c
INNER JOIN Personal p ON p.id_personal = c.id_personal
INNER JOIN local_groups g ON g.nume_grup = CASE p.utilizator WHEN 'admin' THEN N'Administratori' ELSE N'Grefieri' END
GO
INSERT INTO local_personal_drepturi_dosar (id_personal, id_tipcategoriecaz, permisiuni)
SELECT id_personal, 2, 'CAMT' FROM Personal WHERE utilizator = 'grefier'
GO
