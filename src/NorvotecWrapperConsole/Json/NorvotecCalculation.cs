/*
 * JSON model for one pricing request and its reply, where the same object is read in and written
 * back out. Program.getPrice copies MaterialCode through Discount into Parameters[1..14], calls
 * Get_Price, then overwrites PriceHEX through HexTotalWeight with Results[21..29] and serializes
 * the whole object. Every field is a double, codes included, and any property missing from the
 * input JSON stays 0.
 */
using Newtonsoft.Json;

namespace NorvotecWrapperConsole.Json
{
    public class NorvotecCalculation
    {
        /// <summary>
        /// Not read when pricing; the norvotec type comes from the command line option instead.
        /// </summary>
        [JsonProperty("sNorvotecTypeVal")]
        public double sNorvotecTypeVal { get; set; }
        /// <summary>
        /// MaterialCode to Discount map in declaration order onto Parameters[1] to Parameters[14],
        /// so adding or reordering them here means changing the index list in getPrice too.
        /// </summary>
        [JsonProperty("MaterialCode")]
        public double MaterialCode { get; set; }
        [JsonProperty("SealingCode")]
        public double SealingCode { get; set; }
        [JsonProperty("ProfileType")]
        public double ProfileType { get; set; }
        [JsonProperty("TotalWidth")]
        public double TotalWidth { get; set; }
        [JsonProperty("BypassWidth")]
        public double BypassWidth { get; set; }
        [JsonProperty("BypassType")]
        public double BypassType { get; set; }
        [JsonProperty("DamperWidth")]
        public double DamperWidth { get; set; }
        [JsonProperty("DamperType")]
        public double DamperType { get; set; }
        [JsonProperty("DamperShaftCode")]
        public double DamperShaftCode { get; set; }
        [JsonProperty("Steps")]
        public double Steps { get; set; }
        [JsonProperty("PaintedFramework")]
        public double PaintedFramework { get; set; }
        [JsonProperty("TightnessTest")]
        public double TightnessTest { get; set; }
        [JsonProperty("ClosedPlates")]
        public double ClosedPlates { get; set; }
        [JsonProperty("Discount")]
        public double Discount { get; set; }
        /// <summary>
        /// PriceHEX to HexTotalWeight are outputs taken unrounded from Results[21] to Results[29]
        /// in declaration order, so any values sent in the request are replaced.
        /// </summary>
        [JsonProperty("PriceHEX")]
        public double PriceHEX { get; set; }
        [JsonProperty("PriceBypass")]
        public double PriceBypass { get; set; }
        [JsonProperty("DamperPrice")]
        public double DamperPrice { get; set; }
        [JsonProperty("NetPriceHEX")]
        public double NetPriceHEX { get; set; }
        [JsonProperty("NetBypassPrice")]
        public double NetBypassPrice { get; set; }
        [JsonProperty("NetDamperPrice")]
        public double NetDamperPrice { get; set; }
        /// <summary>
        /// Distinct from BypassWidth: BypassWidth is the input sent as Parameters[5], while
        /// Bypass_Width is the output from Results[27], and their JSON names differ only by the
        /// underscore.
        /// </summary>
        [JsonProperty("Bypass_Width")]
        public double Bypass_Width { get; set; }
        [JsonProperty("NumberofModules")]
        public double NumberofModules { get; set; }
        [JsonProperty("HexTotalWeight")]
        public double HexTotalWeight { get; set; }
    }
}
