' Keeps one shared lookup of water species properties and a parameter group for water species.
' setupFactorsTable builds Water_Species_Table from three parallel arrays in the order of
' NameList.WATER_SPECS_LIST. Each name is keyed to a WaterSpeciesElement holding its list
' position, charge, diffusion coefficient and molecular weight. The constructor calls
' setupFactorsTable, so building one WaterSpecs fills the table. Until then the shared getters
' index a table that is Nothing. After a calculation, every parameter of the group notifies its
' listeners.
Imports System.Math
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.param.param_unit

Namespace globalresources
''' <summary>
''' Class WaterSpecies	contains information about a water specie
''' specie name is equal to the index in the Water_Species_Table hashtable. 
''' MolecularWeight - molecular weight of specie
''' Charge - specie charge
''' Diffusion - specie diffusion in water [m2/s]   
''' </summary>
<Serializable()> _
Public Class WaterSpecs
    Inherits ParamGroup


    Public Sub New(ByRef parent As AbstractModel, ByVal name As String)
        MyBase.New(parent, name)
        setupFactorsTable()
    End Sub

    '+Water species charge array that appear into 
    '& de water phase table
    Public Shared species_charge() As Integer = New Integer() {1, -1, 0, 0, -1, _
                                                           -2, 2, 0, -1, 0, _
                                                           -1, -2, 1, -1, 2, 2, 1, -2, 2, 2}
    '+Water species diffusivity array
    public Shared species_diff_coef() As Double = New Double() {0.000000009321, 0.00000000526, 0.00000000196, 0.000000002, 0.000000001105, _
                                                     0.00000000092, 0.00000000072, 0.00000000124, 0.000000001089, 0.00000000161, _
                                                     0.000000002, 0.000000002, 0.000000001334, 0.000000002032, 0.000000000792, _
                                                     0.000000000847, 0.000000001, 0.000000001065, 0.000000001, 0.000000000791}

    'Specie Molecular Weight Table
    Public Shared species_molecular_weight() As Double = New Double() _
        {1.0, 17, 44, 62, 61, _
         60, 56, 60.05, 59.05, 34, _
         33, 32, 23, 35.5, 40, _
         137, 39.1, 96, 24.3, 87.6}

    ' specie name is equal to the index in the Water_Species_Table hashtable. 
    ' MolecularWeight - molecular weight of specie
    ' Charge - specie charge
    ' Diffusion - specie diffusion in water [m2/s]   

    Public Shared Water_Species_Table As Hashtable

    Private mConc As Double

    ''' <summary>
    ''' Entry i takes element i of each array, so each array must hold at least as many values as
    ''' WATER_SPECS_LIST. Each holds twenty now, and a shorter one throws IndexOutOfRangeException.
    ''' A duplicate name makes Hashtable.Add throw. The Nothing check turns every later call into a
    ''' no-op.
    ''' </summary>
    Public Shared Sub setupFactorsTable()
        If Water_Species_Table Is Nothing Then
            Water_Species_Table = New Hashtable()
            For i As Integer = 0 To NameList.WATER_SPECS_LIST.Count - 1
                Water_Species_Table.Add(NameList.WATER_SPECS_LIST(i), New WaterSpeciesElement( _
                                        i, species_charge(i), species_diff_coef(i), species_molecular_weight(i)))
            Next
        End If
    End Sub

    ''' <summary>
    ''' The combined H2S/HS/S name gets the plain mean of the three parts' weights. The HAC/AC name
    ''' takes HAC's weight alone. Any other name is looked up directly. An unknown name yields
    ''' Nothing from the Hashtable, and reading MolecularWeight then throws NullReferenceException.
    ''' </summary>
    Public Shared Function get_molecular_weight(ByVal speciesName As String) As Double
        Dim molecular_weight As Double
        If (speciesName = NameList.WATER_SPEC_H2S_HS_S) Then
            molecular_weight = CType(Water_Species_Table(NameList.WATER_SPEC_H2S), WaterSpeciesElement).MolecularWeight
            molecular_weight += CType(Water_Species_Table(NameList.WATER_SPEC_HS), WaterSpeciesElement).MolecularWeight
            molecular_weight += CType(Water_Species_Table(NameList.WATER_SPEC_S2), WaterSpeciesElement).MolecularWeight
            molecular_weight = molecular_weight / 3.0
        ElseIf (speciesName = NameList.WATER_SPEC_HAC_AC) Then
            molecular_weight = CType(Water_Species_Table(NameList.WATER_SPEC_HAC), WaterSpeciesElement).MolecularWeight
        Else
            molecular_weight = CType(Water_Species_Table(speciesName), WaterSpeciesElement).MolecularWeight
        End If
        Return molecular_weight
    End Function

    Public Shared Function getWaterSpecDiffCoef(ByVal speciesName As String) As Double
        Dim diff As Double = CType(Water_Species_Table(speciesName), WaterSpeciesElement).Diffusion
        Return diff
    End Function

    Public Shared Function getWaterSpecCharge(ByVal speciesName As String) As Integer
        ' Charge is stored as Double but filled from the whole numbers in species_charge, so CInt
        ' returns them exactly.
        Dim charge As Double = CType(Water_Species_Table(speciesName), WaterSpeciesElement).Charge
        Return CInt(charge)
    End Function

    ''' <summary>
    ''' Unlike the other getters, an unknown name returns -1 here instead of throwing. A known name
    ''' returns its position in WATER_SPECS_LIST.
    ''' </summary>
    Public Shared Function getWaterSpecIndex(ByVal specieName As String) As Integer
        Dim indes As Integer
        If (Water_Species_Table(specieName) Is Nothing) Then
            indes = -1
        Else
            indes = CType(Water_Species_Table(specieName), WaterSpeciesElement).Index
        End If

        Return indes
    End Function

    Public Overrides Sub writeComments(ByRef caseFileStream As System.IO.StreamWriter)
        caseFileStream.WriteLine("# water species")
    End Sub

    Public Overrides Sub afterCalculation()
        MyBase.afterCalculation()
        ' This runs after the base class's own afterCalculation work, and each parameter is
        ' notified with an empty string.
        For Each p As AbstractParameter In mParamHashTable.Values
            p.notifyListeners("")
        Next
    End Sub

    Public Sub setPureWater()
    End Sub

    Public Sub setKnownpH()
    End Sub

    Public Sub setUnKnownpH()
    End Sub

End Class


''' <summary>
''' Plain record for one species. Index is set from the position in WATER_SPECS_LIST, and the public
''' fields can be changed by any holder.
''' </summary>
Public Class WaterSpeciesElement

    Public Charge As Double

    Public Diffusion As Double

    Public Index As Integer

    Public MolecularWeight As Double

    Public Sub New(ByVal i As Integer, ByVal ch As Double, _
                   ByVal diff As Double, ByVal mw As Double)
        Index = i
        Charge = ch
        Diffusion = diff
        MolecularWeight = mw
    End Sub

    ''' <summary>
    ''' Index is left out, and the output is charge, diffusion and weight joined by ", ".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Charge.ToString & ", " & Diffusion.ToString & ", " _
                    & MolecularWeight.ToString
    End Function

End Class
End Namespace
