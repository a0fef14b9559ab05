/*
 * Runs a top-of-line corrosion point model on data taken from the case's flow and condensation
 * models. Simulation is allowed only for stratified flow, and the condensation model is treated as
 * a prerequisite. collectDataForCorrSim runs the base collection, then passes the condensation
 * rate, regime index and maximum droplet to PointModel.setTLCData_F. Temperature, its parameter
 * and the chemistry composition also come from the condensation model.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using edu.obrelia.zalbemex.modeling.basemodel;
using edu.obrelia.zalbemex.modeling.globalresources;
using edu.obrelia.zalbemex.modeling.param;
using edu.obrelia.zalbemex.multicorp.basemodel;
using edu.obrelia.zalbemex.multicorp.condensation;


namespace edu.obrelia.zalbemex.multicorp.corrosion.point
{
    /// <summary>
    /// The base parameterless constructor runs first, so this type keeps the top-of-line display
    /// name and changes only mModelName.
    /// </summary>
    public class CO2CorpModel : TopCorpModel
    {
        public CO2CorpModel()
        {
            mModelName = NameList.MODEL_NAME_CO2CORP;
        }
    }

    public class TopCorpModel : PointModel
    {
        private AbstractCase blcCorrosionCase;

        public TopCorpModel() { mDisplayName = NameList.MODEL_NAME_TOPCORP; }
        /// <summary>
        /// Passes the case by reference to the base along with the corrosion model name, then sets
        /// the same display name as the parameterless constructor.
        /// </summary>
        public TopCorpModel(ref AbstractCase cc)
            : base(cc, NameList.MODEL_NAME_CORROSION_MODEL)
        {
            mDisplayName = NameList.MODEL_NAME_TOPCORP;
        }

        //incorporate error messages when corrosion simulation is unsuccessful due to lack of prereqs
        public override bool isCorrosionPossible(bool showError = true)
        {
            // Stratified flow is the only case that permits simulation; showError controls only
            // the warning, not the result.
            var isSimulationPossible = ((mCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL)) as FlowModel).isStratified() == true;

            //if not stratified, send error message
            if (!isSimulationPossible && showError)
                Trace.WriteLine("WARNING: flow pattern is not stratified therefore simulation is disabled. Please adjust flow parameters to get a stratified flow pattern in order to continue.", TraceEventType.Warning.ToString());

            return isSimulationPossible;
        }

        public override bool arePreprocsDone()
        {
            return isPrereqDone(mCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION));
        }

        public override edu.obrelia.zalbemex.modeling.param.Parameter getTemperatureParameter()
        {
            // Returns the condensation model's interface temperature parameter itself, whereas
            // collectTemperature averages that value with the case temperature.
            return (edu.obrelia.zalbemex.modeling.param.Parameter)((mCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION)) as AbstractCondensationModel).getParameter(NameList.INTERFACE_TEMPERATURE);
        }

        public override bool collectDataForCorrSim()
        {
            base.collectDataForCorrSim();

            try
            {
                //collect parameters from condensation model
                var condensation = mCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION) as AbstractCondensationModel;

                var tlcCorrMechanism = Conversions.ToDouble(condensation.getParameter(NameList.CONDENSATION_RATE).getValue());
                // The regime is stored as its position in CONDENSATION_REGIME_OPTIONS, so a value
                // matching the third option gives 2 and an unmatched value gives -1.
                var tlcCondRegimeValue = Array.IndexOf(NameList.CONDENSATION_REGIME_OPTIONS, RuntimeHelpers.GetObjectValue(condensation.getParameter(NameList.CONDENSATION_REGIME).getValue()));
                var tlcDrop = Conversions.ToDouble(condensation.getParameter(NameList.MAX_DROPLET).getValue());

                PointModel.setTLCData_F(ref tlcCorrMechanism, ref tlcCondRegimeValue, ref tlcDrop);

                return true;
            }
            catch (Exception ex)
            {
                Trace.WriteLine("Failed to collect data for simulation. Reason: " + ex.Message + " Source: " + ex.Source, TraceEventType.Error.ToString());
                Trace.WriteLine("Failed to set tlc data", TraceEventType.Error.ToString());
                return false;
            }
        }

        public override void simulate()
        {
            Trace.WriteLine(this.DisplayName + " is running ...", TraceEventType.Information.ToString());
            base.simulate();
            Trace.WriteLine(this.DisplayName + " completed successfully.", TraceEventType.Information.ToString());
        }

        public override void generateCaseFile(string fileName)
        {
            base.generateCaseFile(fileName);
        }

        public override ChemistryModel collectCompositionModel()
        {
            return (mCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION) as AbstractCondensationModel).getComposition();
        }

        public override double collectTemperature()
        {
            // Takes the mean of the interface and case temperatures: for example, an interface
            // value of 20 and a case value of 40 give (20 + 40) / 2 = 30.
            return (((mCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION)) as AbstractCondensationModel).getParameter(NameList.INTERFACE_TEMPERATURE).getDoubleValue() + mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue()) / 2.0d;
        }

        public override string getDescId()
        {
            return NameList.DESC_MULTICORP_MODEL;
        }

        public override AbstractModel newClone(ref AbstractModel parent)
        {
            // Instantiating the runtime type keeps a CO2CorpModel clone a CO2CorpModel; this needs
            // a public parameterless constructor, and only the corrosion case is set on the clone
            // here.
            TopCorpModel clone = (TopCorpModel)Activator.CreateInstance(GetType());
            AggregateModel corrosionCase;
            //clone object and the parent, if any
            if (object.ReferenceEquals(parent, null))
            {
                // With no parent, the clone shares this model's own corrosion case.
                corrosionCase = getCorrosionCase();
                clone.setCorrosionCase(ref corrosionCase);
            }
            else
            {
                // A parent must be an AggregateModel or the cast throws; the clone is attached to
                // it, and parent is written back through the ref.
                corrosionCase = (AggregateModel)parent;
                clone.setCorrosionCase(ref corrosionCase);
                parent = corrosionCase;
            }

            return clone;
        }
    }
}
