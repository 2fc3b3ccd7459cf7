/*
 * JSON model for one performance request and its reply: inlet conditions and geometry go in, and
 * outlet values are added to the same object. Program.getPerformance copies the inlet fields into
 * a 1-based Parameters array and passes SizeHEX and ChannelHEX as separate arguments to CrossH2.
 * It then fills the outlet fields from fixed Results indices, most of them rounded, and serializes
 * the object back. Pressures and air velocities are strings because each one joins two values with
 * "/".
 */
using Newtonsoft.Json;

namespace NorvotecWrapperConsole.Json
{
    public class NorvotecPerformance
    {
        /// <summary>
        /// SizeHEX and ChannelHEX are not placed in the Parameters array; they go to CrossH2 as
        /// their own arguments.
        /// </summary>
        [JsonProperty("SizeHEX")]
        public double SizeHEX { get; set; }
        [JsonProperty("ChannelHEX")]
        public double ChannelHEX { get; set; }
        [JsonProperty("ColdInletFlow")]
        public double ColdInletFlow { get; set; }
        [JsonProperty("ColdInletTemp")]
        public double ColdInletTemp { get; set; }
        [JsonProperty("ColdMoistIn")]
        public double ColdMoistIn { get; set; }
        [JsonProperty("ColdPressureIn")]
        public double ColdPressureIn { get; set; }
        [JsonProperty("WarmInletFlow")]
        public double WarmInletFlow { get; set; }
        [JsonProperty("WarmInletTemp")]
        public double WarmInletTemp { get; set; }
        [JsonProperty("WarmMoistIn")]
        public double WarmMoistIn { get; set; }
        [JsonProperty("WarmPressureIn")]
        public double WarmPressureIn { get; set; }
        [JsonProperty("WidthTotal")]
        public double WidthTotal { get; set; }
        [JsonProperty("Step")]
        public double Step { get; set; }
        [JsonProperty("BypassCode")]
        public double BypassCode { get; set; }
        /// <summary>
        /// getPerformance never reads Modules, HorizontalPlates or Conduction, so they are echoed
        /// back unchanged.
        /// </summary>
        [JsonProperty("Modules")]
        public double Modules { get; set; }
        /// <summary>
        /// PressureInlet goes to Parameters[13], after BypassCode at 11, so Parameters[12] is left
        /// at 0.
        /// </summary>
        [JsonProperty("PressureInlet")]
        public double PressureInlet { get; set; }
        [JsonProperty("DiffPressure")]
        public double DiffPressure { get; set; }
        [JsonProperty("FlowShape")]
        public double FlowShape { get; set; }
        [JsonProperty("HorizontalPlates")]
        public double HorizontalPlates { get; set; }
        [JsonProperty("Conduction")]
        public double Conduction { get; set; }
        /// <summary>
        /// Output taken from Results[0] and rounded to one decimal; the other outputs are filled
        /// whatever this value is.
        /// </summary>
        [JsonProperty("ErrorCode")]
        public double ErrorCode { get; set; }
        [JsonProperty("ColdOutletFlow")]
        public double ColdOutletFlow { get; set; }
        [JsonProperty("ColdOutletTemp")]
        public double ColdOutletTemp { get; set; }
        [JsonProperty("ColdMoistOut")]
        public double ColdMoistOut { get; set; }
        /// <summary>
        /// Built from Results[26] and Results[44], each rounded to a whole number with Math.Round's
        /// default to-even rule, so 123.6 and 44.5 give "124/44".
        /// </summary>
        [JsonProperty("ColdPressureOut")]
        public string ColdPressureOut { get; set; }
        /// <summary>
        /// Results[33] is a fraction scaled to percent and rounded to two decimals, so 0.78345
        /// becomes 78.35.
        /// </summary>
        [JsonProperty("ColdEfficiency")]
        public double ColdEfficiency { get; set; }
        [JsonProperty("ColdEfficiencyDry")]
        public double ColdEfficiencyDry { get; set; }
        /// <summary>
        /// Results[40] then Results[38], each rounded to two decimals and turned into text with the
        /// current culture, so the decimal separator can be a comma.
        /// </summary>
        [JsonProperty("ColdAirVelocity")]
        public string ColdAirVelocity { get; set; }
        [JsonProperty("WarmOutletFlow")]
        public double WarmOutletFlow { get; set; }
        [JsonProperty("WarmOutletTemp")]
        public double WarmOutletTemp { get; set; }
        [JsonProperty("WarmMoistOut")]
        public double WarmMoistOut { get; set; }
        [JsonProperty("WarmPressureOut")]
        public string WarmPressureOut { get; set; }
        [JsonProperty("WarmEfficiency")]
        public double WarmEfficiency { get; set; }
        [JsonProperty("WarmDryEfficiency")]
        public double WarmDryEfficiency { get; set; }
        [JsonProperty("WarmAirVelocity")]
        public string WarmAirVelocity { get; set; }
        [JsonProperty("Power")]
        public double Power { get; set; }
        [JsonProperty("SensiblePower")]
        public double SensiblePower { get; set; }
        [JsonProperty("Condensate")]
        public double Condensate { get; set; }
        [JsonProperty("CondTemp")]
        public double CondTemp { get; set; }
        [JsonProperty("Weight")]
        public double Weight { get; set; }
        /// <summary>
        /// An output from Results[35] rounded to one decimal; the bypass input for this calculation
        /// is BypassCode.
        /// </summary>
        [JsonProperty("BypassWidth")]
        public double BypassWidth { get; set; }
    }
}
