using System.Collections.Generic;
using gartaro.datamart;

namespace App.Bridge {
    public interface IPropertyExporter {
        /// <summary>
        /// Two overloads, for IList and List; a List argument binds to the List overload, so both
        /// must behave the same.
        /// </summary>
        void Export(IList<Efrsb_property_class> properties);
        void Export(List<Efrsb_property_class> properties);
    }

    public interface IExposureNotifier {
        void Notify(ExposureRecipients recipients);
        void NotifyBatch(ExposureRecipients recipients);
    }
}
