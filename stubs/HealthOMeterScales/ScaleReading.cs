// Stand-in for the Health o meter V2 scales library: ScaleReading is the payload of the event a
// scale raises when it sends values (HealthOMeterValuesChangedEvent). Nothing reads its values yet.
namespace HealthOMeterV2Scales
{
    public class ScaleReading
    {
    }
}
