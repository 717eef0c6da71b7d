// Stand-in for the host SDK's time data: dates and times, with pure dates and pure times marked in
// their lowest ticks as GH_Convert makes them.
using System;
using System.Globalization;
using GH_IO.Serialization;

namespace Grasshopper.Kernel.Types
{
    public partial class GH_Time : GH_Goo<DateTime>
    {
        public GH_Time() { }
        public GH_Time(DateTime d) : base(d) { }
        public override bool IsValid => true;
        public override string TypeName => "Time";
        public override string TypeDescription => "A date and time";
        public override IGH_Goo Duplicate() => new GH_Time(m_value);
        public override string ToString()
        {
            switch (GH_Convert.GetTimeKind(m_value))
            {
                case GH_TimeKind.Time: return m_value.ToString("HH:mm:ss", CultureInfo.InvariantCulture);
                case GH_TimeKind.Date: return m_value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
            }
            return m_value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
        }

        /// <summary>Text with a time only gives a pure time, with a date only a pure date.</summary>
        public override bool CastFrom(object source)
        {
            if (source is IGH_Goo goo && !(source is GH_Time)) source = goo.ScriptVariable();
            switch (source)
            {
                case GH_Time t: m_value = t.Value; return true;
                case DateTime d: m_value = d; return true;
                case string s:
                    if (TimeSpan.TryParse(s.Trim(), CultureInfo.InvariantCulture, out var span) && s.Contains(":") && span.Days == 0)
                    { m_value = GH_Convert.CreatePureTime(new DateTime(span.Ticks)); return true; }
                    var d2 = DateTime.MinValue;
                    if (!GH_Convert.StringToDate(s, ref d2)) return false;
                    m_value = s.Contains(":") ? d2 : GH_Convert.CreatePureDate(d2);
                    return true;
            }
            return false;
        }
        public override bool Write(GH_IWriter writer) { writer.SetDate("date", m_value); return true; }
        public override bool Read(GH_IReader reader) { m_value = reader.GetDate("date"); return true; }
    }
}

namespace Grasshopper.Kernel
{
    public static partial class GH_Convert
    {
        const long TicksPerMicro = 10;

        /// <summary>The date part, marked as a pure date by one tick past midnight.</summary>
        public static DateTime CreatePureDate(DateTime d) => d.Date.AddTicks(1);
        /// <summary>A time of day on the first day of year 1, marked as a pure time by two ticks past a whole microsecond.</summary>
        public static DateTime CreatePureTime(int hour, int minute, int second) =>
            CreatePureTime(new DateTime(Math.Max(0L, hour * TimeSpan.TicksPerHour + minute * TimeSpan.TicksPerMinute + second * TimeSpan.TicksPerSecond)));
        public static DateTime CreatePureTime(DateTime d)
        {
            var t = d.TimeOfDay.Ticks;
            return new DateTime(t - t % TicksPerMicro + 2);
        }
        public static GH_TimeKind GetTimeKind(DateTime d) =>
            d.Ticks < TimeSpan.TicksPerDay && d.Ticks % TicksPerMicro == 2 ? GH_TimeKind.Time
            : d.TimeOfDay.Ticks == 1 ? GH_TimeKind.Date : GH_TimeKind.DateAndTime;
        /// <summary>The kind two values share, else Neither.</summary>
        public static GH_TimeKind GetTimeKind(DateTime a, DateTime b)
        {
            var k = GetTimeKind(a);
            return k == GetTimeKind(b) ? k : GH_TimeKind.Neither;
        }
    }
}
