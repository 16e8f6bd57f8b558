/*
 * Declares a reader that fills itself from one WMI management object.
 */
using System.Management;

namespace management_objects
{
	interface IManagement_object_reader
	{
		void read_from(ManagementObject management_object);
	}
}
