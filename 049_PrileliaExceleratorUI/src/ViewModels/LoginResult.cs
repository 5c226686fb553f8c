/*
 * Login outcome; its default value has success false and a null message and company list.
 */
using Prilelia.API.Types.Models;
using System.Collections.Generic;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public struct LoginResult
    {
        public bool success;
        public string errorMessage;
        public List<CompanyDetailDTO> companies;
    }
}
