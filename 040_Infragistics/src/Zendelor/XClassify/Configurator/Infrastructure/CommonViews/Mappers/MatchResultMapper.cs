using System;
using System.Collections.Generic;
using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;
using Zendelor.XClassify.CLIX.Config.MatchResult;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;
using Zendelor.XClassify.Configurator.XClassifyProject.Mappers;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Mappers
{
  public class MatchResultMapper
  {
    /// <summary>
    /// Lists the match items from each classifier and orders them by a class's confidence summed
    /// over all classifiers.
    /// </summary>
    public static List<MatchResultItem> GetMatchResultItems(Universe project, MatchResult matchResult)
    {
      MatchResult localMatchResult = matchResult;
      List<MatchResultItem> theMatchResultItems = new List<MatchResultItem>();
      // Containing the class Ids already inserted into the list theMatchResultItems
      // Class Ids cannot be inserted twice into the list theMatchResultItems
      List<int> alreadyInsertedClassIds = new List<int>();
      // Determine the "Conf" by adding "Conf" for each classifier and match item
      Dictionary<int, double> classIdConf = new Dictionary<int, double>();
      foreach (Classifier classifier in localMatchResult.ClassifierCollection)
      {
        // Restrict the number of displayed MatchItems per Classifier (as in SinkPool)
        int numMatchItemsForClassifierDisplayed = 2;
        // Get only the most relevant MatchItems (which are the first MatchItems after the list is sorted)
        string classifierDisplayName = ProjectMapper.ClassifierDisplayName(project.CLIX, classifier.Id);
        string colorName = ProjectMapper.ClassifierColorName(project.CLIX, classifier.Id);
        foreach (MatchItem matchItem in classifier.MatchItemCollection)
        {
          // A class already listed by an earlier classifier is always added and adds its Conf to
          // the total, whatever this classifier's limit of two.
          if (alreadyInsertedClassIds.Contains(matchItem.ClassId) == true)
          {
            // add this "Conf" to the "Order" in the list MatchItems
            theMatchResultItems.Add(new MatchResultItem(project, classifierDisplayName, matchItem.ClassId,
            matchItem.Conf, colorName, classifier.Id));
            classIdConf[matchItem.ClassId] = classIdConf[matchItem.ClassId] + matchItem.Conf;
          }
          else
          {
            // A class that is new takes up one of this classifier's two slots; new classes after
            // that are left out completely.
            if (numMatchItemsForClassifierDisplayed > 0)
            {
              theMatchResultItems.Add(new MatchResultItem(project, classifierDisplayName, matchItem.ClassId,
                matchItem.Conf, colorName, classifier.Id));
              alreadyInsertedClassIds.Add(matchItem.ClassId);
              classIdConf.Add(matchItem.ClassId, matchItem.Conf);
              numMatchItemsForClassifierDisplayed--;
            }
          }
        } // foreach loop
      } // foreach loop

      // Every row of a class gets the same summed Order, so for example Confs of 0.6 and 0.3 give
      // both rows an Order of 0.9 before the sort.
      foreach (MatchResultItem mri in theMatchResultItems) mri.Order = classIdConf[mri.ClassId];
      theMatchResultItems.Sort();
      return theMatchResultItems;
    }
  }
}
