/*
 * Holds a delegate-backed ICommand for WPF bindings and two pairs of extension methods that
 * convert between data rows and plain records. Each To... method builds a new record from a row,
 * turning a field into null when the row's matching check method reports it unset. Each CopyTo...
 * method writes a record back into an existing row in place and returns that same row, assigning
 * nullable fields only when they hold a value.
 */
using System;
using System.Windows.Input;
using Accounts;

namespace App.Audit
{
    /// <summary>
    /// Stores whichever delegates its constructor received; the ones not given stay null.
    /// </summary>
    public class RelayCommand : ICommand
    {
        private readonly Action execute;
        private readonly Action<Object> executeWithParameter;
        private readonly Predicate<Object> canExecute;

        public RelayCommand(Action execute)
        {
            this.execute = execute;
        }

        public RelayCommand(Action<Object> execute)
        {
            executeWithParameter = execute;
        }

        public RelayCommand(Action<Object> execute, Predicate<Object> canExecute)
        {
            this.executeWithParameter = execute;
            this.canExecute = canExecute;
        }

        /// <summary>
        /// Without a predicate the command is always enabled; with one, the binding's parameter is
        /// passed through to it.
        /// </summary>
        public Boolean CanExecute(Object parameter)
        {
            return canExecute == null || canExecute(parameter);
        }

        /// <summary>
        /// Handlers are registered on CommandManager.RequerySuggested, so WPF re-asks CanExecute on
        /// its own requery events rather than on any call from this class.
        /// </summary>
        public event EventHandler CanExecuteChanged
        {
            add
            {
                CommandManager.RequerySuggested += value;
            }
            remove
            {
                CommandManager.RequerySuggested -= value;
            }
        }

        /// <summary>
        /// Runs the parameterless action, the parameterized one, or neither; a command built with
        /// the parameterless constructor ignores the parameter.
        /// </summary>
        public void Execute(Object parameter)
        {
            if (execute != null)
                execute();
            if (executeWithParameter != null)
                executeWithParameter(parameter);
        }
    }

    public static class CreditorMapper
    {
        /// <summary>
        /// Author becomes null when j() is true; every other field is copied as is.
        /// </summary>
        public static BuildingRecord ToRepaymentRequest(this DataAccess.grp tradeExecutionInfo)
        {
            var result = new BuildingRecord
            {
                BuildingId = tradeExecutionInfo.A,
                ManprocId = tradeExecutionInfo.a,
                Number = tradeExecutionInfo.B,
                Name = tradeExecutionInfo.b,
                PostIndex = tradeExecutionInfo.C,
                Province = tradeExecutionInfo.c,
                City = tradeExecutionInfo.D,
                Address = tradeExecutionInfo.d,
                Author = (tradeExecutionInfo.j()) ? (Guid?)null : tradeExecutionInfo.E,
                BuildingSum = tradeExecutionInfo.e,
                BuildingRest = tradeExecutionInfo.F,
            };
            return result;
        }

        /// <summary>
        /// Mutates and returns the passed row, so the caller's row and the result are the same
        /// object.
        /// </summary>
        public static DataAccess.grp CopyToCreditorGroup(this BuildingRecord procedure, DataAccess.grp tradeExecutionInfo)
        {
            tradeExecutionInfo.A = procedure.BuildingId;
            tradeExecutionInfo.a = procedure.ManprocId;
            tradeExecutionInfo.B = procedure.Number;
            tradeExecutionInfo.b = procedure.Name;
            tradeExecutionInfo.C = procedure.PostIndex;
            tradeExecutionInfo.c = procedure.Province;
            tradeExecutionInfo.D = procedure.City;
            tradeExecutionInfo.d = procedure.Address;
            tradeExecutionInfo.e = procedure.BuildingSum;
            tradeExecutionInfo.F = procedure.BuildingRest;
            // A null Author leaves E holding its earlier value instead of clearing it.
            if (procedure.Author.HasValue)
                tradeExecutionInfo.E = procedure.Author.Value;

            return tradeExecutionInfo;
        }
    }

    public static class ClaimMapper
    {
        public static ClaimHistoryRecord ToClaimInfo(this CreditorRegistry.grx entity)
        {
            var result = new ClaimHistoryRecord
            {
                HistoryId = entity.A,
                ClaimId = entity.a,
                RootId = entity.E,
                Note = entity.D,
                Comment = entity.b,
                LinkToNext = entity.g
            };

            // Each nullable field is null when its paired check returns true; for example
            // LineNumber is null when i() is true, otherwise it takes B.
            result.LineNumber = entity.i() ? (long?)null : entity.B;
            result.DateIn = entity.k() ? (DateTime?)null : entity.C;
            result.DatePaid = entity.l() ? (DateTime?)null : entity.c;
            result.SumPaid = entity.n() ? (decimal?)null : entity.d;
            result.SumRest = entity.r() ? (decimal?)null : entity.f;
            result.PreviousId = entity.p() ? (Guid?)null : entity.e;
            result.NextId = entity.q() ? (Guid?)null : entity.F;
            result.OutcomeId = entity.u() ? (Guid?)null : entity.H;

            return result;
        }

        /// <summary>
        /// Fields that are null in the record keep the row's existing column values; for example a
        /// null SumPaid leaves d untouched.
        /// </summary>
        public static CreditorRegistry.grx CopyToClaimRecord(this ClaimHistoryRecord entity, CreditorRegistry.grx dataEntity)
        {
            dataEntity.A = entity.HistoryId;
            dataEntity.a = entity.ClaimId;
            dataEntity.E = entity.RootId;
            dataEntity.D = entity.Note;
            dataEntity.b = entity.Comment;
            dataEntity.g = entity.LinkToNext;

            if (entity.LineNumber.HasValue)
                dataEntity.B = entity.LineNumber.Value;
            if (entity.DateIn.HasValue)
                dataEntity.C = entity.DateIn.Value;
            if (entity.DatePaid.HasValue)
                dataEntity.c = entity.DatePaid.Value;
            if (entity.SumPaid.HasValue)
                dataEntity.d = entity.SumPaid.Value;
            if (entity.SumRest.HasValue)
                dataEntity.f = entity.SumRest.Value;
            if (entity.PreviousId.HasValue)
                dataEntity.e = entity.PreviousId.Value;
            if (entity.NextId.HasValue)
                dataEntity.F = entity.NextId.Value;
            if (entity.OutcomeId.HasValue)
                dataEntity.H = entity.OutcomeId.Value;

            return dataEntity;
        }
    }
}
