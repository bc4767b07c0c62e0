Partial Public Class DosarComponente

    Protected data_decizie_componenta As Global.EcrisWseConnector.CEditDate

    Protected data_componenta As Global.EcrisWseConnector.CEditDate

    Protected id_comp As Object

    Protected numar As Object

    Protected id_tip_decizie As Object

    Protected numar_decizie As Object

    Protected id_tipstadiuprocesual As Object

    Protected sectia_DC As Object

    Protected numar_volume As Object

    Protected data_ziua As Object

    Protected data_luna As Object

    Protected data_anul As Object

    Protected data As Object

    Protected c_numar As Global.EcrisWseConnector.CTitlu_Camp_Form

    Protected c_data As Global.EcrisWseConnector.CTitlu_Camp_Form

    Protected c_id_institutie As Global.EcrisWseConnector.CTitlu_Camp_Form

    Protected c_id_tip_decizie As Global.EcrisWseConnector.CTitlu_Camp_Form

    Protected c_data_decizie As Global.EcrisWseConnector.CTitlu_Camp_Form

    Protected c_id_tipstadiuprocesual As Global.EcrisWseConnector.CTitlu_Camp_Form

    Protected c_nr_volume As Global.EcrisWseConnector.CTitlu_Camp_Form

    Protected cb As Global.EcrisWseConnector.CCombo

    Protected c As Global.EcrisWseConnector.CStoredProc

    Protected id_tip_decizie_id_categorie As Object

    Protected cc As Global.EcrisWseConnector.CStoredProc

    Protected eroare As Object

    Protected data_decizie_ziua As Object

    Protected data_decizie_luna As Object

    Protected data_decizie_anul As Object

    Protected text_decizie As Object

    Protected cbactiv As Global.EcrisWseConnector.CComboActiv

    Protected combo_tip_solutie As Global.EcrisWseConnector.Combo_Tree

    Protected c_data_ordonata As Global.EcrisWseConnector.CTitlu_Camp_Form

    Protected c_numar_ordonata As Global.EcrisWseConnector.CTitlu_Camp_Form

    Protected data_ordonata_componenta As Global.EcrisWseConnector.CEditDate

    Protected data_ordonata_ziua As Object

    Protected data_ordonata_luna As Object

    Protected data_ordonata_anul As Object

    Protected numar_ordonata As Object
End Class
