/*
 * Two RemObjects SDK activators, each tagged with ActivatorAttribute, build new
 * PerformingCenterInfo1 or ResultDetailInfo1 objects through an overridden CreateInstance, with no
 * other state or setup.
 */
namespace Dalledex.Api {
    using RemObjects.SDK;
    
    
    [RemObjects.SDK.ActivatorAttribute()]
    public class PerformingCenterInfo1_Activator : RemObjects.SDK.TypeActivator {
        
        public PerformingCenterInfo1_Activator() {
        }
        
        /// <summary>
        /// Each call returns a fresh default-constructed instance, so callers never share one
        /// object.
        /// </summary>
        public override object CreateInstance() {
            return new Dalledex.Api.PerformingCenterInfo1();
        }
    }
    
    [RemObjects.SDK.ActivatorAttribute()]
    public class ResultDetailInfo1_Activator : RemObjects.SDK.TypeActivator {
        
        public ResultDetailInfo1_Activator() {
        }
        
        public override object CreateInstance() {
            return new Dalledex.Api.ResultDetailInfo1();
        }
    }
}
