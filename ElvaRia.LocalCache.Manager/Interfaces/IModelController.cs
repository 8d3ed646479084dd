/*
 * Creates, looks up and removes models, each call selecting its model through an untyped object
 * parameter.
 */
using ElvaRia.LocalCache.Manager.Models;

namespace ElvaRia.LocalCache.Manager.Interfaces
{
    interface IModelController
    {
        ModelBase CreateModel(object parameter);
        ModelBase GetModel(object parameter);
        void RemoveModel(object parameter);
    }
}
