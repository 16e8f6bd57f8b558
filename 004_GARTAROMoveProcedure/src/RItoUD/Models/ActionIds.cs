/*
 * Carries an action's id, procedure id and name, each tagged by MapToField with the column it
 * pairs with.
 */
using GARTARO.DBHelpers;
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class ActionIds
    {
        [MapToField("action_id")]
        public Guid ActionId { get; set; }

        [MapToField("procedure_id")]
        public Guid ProcedureId { get; set; }

        [MapToField("name")]
        public string Name { get; set; }
    }
}
