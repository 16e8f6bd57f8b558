/*
 * Declares an internal callback that receives one WMI ManagementObject to process.
 */
using System.Management;


namespace App.Bridge {
    internal interface IWmiHandler {
        void ProcessWmiObject(ManagementObject managementObject);
    }
}
