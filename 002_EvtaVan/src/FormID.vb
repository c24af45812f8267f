''' <summary>
''' The views of FrmMain, by their index in Manage (Create_FormManaging, FrmMain.Navigation.vb).
''' </summary>
Friend Enum FormID
    Transaction_Types = 0
    Add_Transaction = 1
    Edit_Transaction = 2
    Register = 3
    pJF_AddEntry = 4
    pJF_EditEntry = 5
    Accounts = 6
    Add_Account = 7
    Edit_Account = 8
    Budgets = 9
    Add_Budget = 10
    Edit_Budget = 11
    Account_1_1 = 12
    RP_Budgets = 13
    Account_Balances = 14
End Enum
