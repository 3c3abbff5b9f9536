/*
 * Counts and data-block sizes for the DATACONNECTION namespace. DATACONNECTION_70 holds a class of
 * the same name with different values, so each reference resolves by namespace.
 */
namespace DATACONNECTION
{
    static class FsmConst
    {
        public const int MAX_SPLICE_MODE_COUNT = 100;
        public const int MAX_HEAT_MODE_COUNT = 30;
        public const int MAX_MEMORY_COUNT = 2000;
        public const int MAX_IMAGE_COUNT = 100;
        //NO1024(Secret) (ShockSensorLevel)
        public const int DATA_SIZE_SECRET = 1024;
        //NO1027(FluidDetect)
        public const int DATA_SIZE_FLUID = 1024;
        //NO1060(LensComp)(ImageLumBalance)
        public const int DATA_SIZE_LENS_COMP = 10240;
    }
}
