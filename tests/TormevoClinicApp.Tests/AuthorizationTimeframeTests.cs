/*
 * Checks that the timeframe view models built from model records show and hand back their values:
 * one over a food subcategory authorization, one over a regional area clinic record with no area
 * set.
 */
using System;
using Tormevo.Clinic.ViewModel;
using Xunit;

namespace Tormevo.Clinic.App.Tests
{
    public class AuthorizationTimeframeTests
    {
        [Fact]
        public void A_timeframe_with_fluid_ounces_shows_them_rounded_and_keeps_its_subcategory()
        {
            var model = new Tormevo.Model.FoodSubcategoryAuthorization { ID = 3, FoodSubcategoryID = 7, StartDate = new DateTime(2024, 1, 1), ReconstitutedFluidOunces = 13.456m };

            var timeframe = new AuthorizationTimeframe(model);

            // 13.456 is shown to two decimal places, so RFO reads "13.46" and not "13.456".
            Assert.Equal("13.46", timeframe.RFO);
            Assert.Equal(7, timeframe.GetSubcategoryAuthorization().FoodSubcategoryID);
        }

        [Fact]
        public void A_regional_area_timeframe_without_an_area_reports_area_id_zero()
        {
            var model = new Tormevo.Model.RegionalAreaClinic { ID = 4, ClinicID = 9, RegionalAreaID = 0, EffectiveStartDate = new DateTime(2024, 1, 1) };

            var timeframe = new RegionalAreaAuthorizationTimeframe(model);

            Assert.Equal(0, timeframe.RegionalAreaID);
        }
    }
}
