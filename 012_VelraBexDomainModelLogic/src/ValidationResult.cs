/*
 * Collects CompilationError codes from a validation pass; the result is valid exactly when no code
 * has been added.
 */
using System.Collections.Generic;
using VelraBex.DomainModel.Logic.Enums;

namespace VelraBex.DomainModel.Logic
{
	public class ValidationResult
	{
		public ValidationResult()
		{
			Errors = new List<CompilationError>();
		}

		public bool IsValid => Errors.Count == 0;

		public IList<CompilationError> Errors { get; }
	}
}
