' Declares a plain enumeration naming the kinds of Sage 200 import the program distinguishes, with
' no behaviour of its own.
Imports System.Data.SqlClient

''' <summary>
''' No values are given, so Visual Basic numbers members from zero in declaration order: Sage200nom
''' is 0 and Sage200Trans is 2.
''' </summary>
Public Enum zSage200importType
    Sage200nom
    Sage20trans_adj
    Sage200Trans
    Sage200TransAdj
    Sage200TransNom
    Sage200TransCash
    Sage200CostCentre
    Sage200Depart
    Sage200priceBand
    Sage200nomRepCat
    Sage200stkLoc
    Sage200cust
    Sage200supp
    Sage200asset
    Sage200custCont
    Sage200custDel
    Sage200suppCont
    Sage200stkPrdGrp
    Sage200stk
    Sage200stkBin
    Sage200stkBinTake
    Sage200ordVal
    Sage200disc
    Sage200discStk
    Sage200discGrp
    Sage200discLink_stk
    Sage200discLink_grp
    Sage200manBOM
    Sage200manBOMitem
    Sage200manLabour
    Sage200manMachine
    Sage200manTool
    Sage200manOpReg
    Sage200manOpRegRes
    Sage200TransReceipt
    Sage200manLabourGrp
    Sage200manMachineGrp
    Sage200manToolGrp
    Sage200proj
    Sage200projGroup
    Sage200projItem
    Sage200projRes
    Sage200projTime
    Sage200projExp
    Sage200projExpItem
    ''' <summary>
    ''' As the last member, Sage200ProjAdj is 45, so only appending new members keeps existing
    ''' values unchanged.
    ''' </summary>
    Sage200ProjAdj
End Enum
